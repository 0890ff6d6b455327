''' <summary>
''' Checks the first Next click, which removes any earlier install before the download prompt. When
''' the msi is in the install folder, the click runs msiexec /x on it and deletes it. Otherwise it
''' runs the UninstallString of the registry entry whose display name matches, as added through
''' Machine.AddUninstallEntry. The download prompt appears afterwards in each case.
''' </summary>
<Collection("Machine")>
Public Class UninstallTests
    ''' <summary>
    ''' The doubled quotes put literal quotation marks around Next.
    ''' </summary>
    Const DownloadPrompt As String = "Click the ""Next"" button to download the latest version"
    Private ReadOnly Machine As Machine

    Public Sub New(machine As Machine)
        Me.Machine = machine
        machine.Reset()
    End Sub

    <Fact>
    Public Sub NextUninstallsThePresentMsiWithMsiexec()
        File.WriteAllText("c:\Ralmeno\OneApp\RalmenoOneApp.msi", "")
        Using wizard = Machine.Start()
            Machine.Button(wizard, "NextButton").PerformClick()
            Assert.Equal({"msiexec /x c:\Ralmeno\OneApp\RalmenoOneApp.msi"}, Machine.Log())
            ' The msi is deleted after msiexec runs, so the wizard no longer treats the install as
            ' present.
            Assert.False(File.Exists("c:\Ralmeno\OneApp\RalmenoOneApp.msi"))
            Assert.StartsWith(DownloadPrompt, Machine.Instructions(wizard))
        End Using
    End Sub

    <Fact>
    Public Sub NextWithoutTheMsiRunsTheUninstallStringOfTheOneAppsEntryOnly()
        ' Only the second entry's display name matches, so only its key is logged. The logged
        ' command carries /X where the stored string has /I.
        Machine.AddUninstallEntry("{11111111-1111-1111-1111-111111111111}", "Another Program", "MsiExec.exe /I{11111111-1111-1111-1111-111111111111}")
        Machine.AddUninstallEntry("{22222222-2222-2222-2222-222222222222}", "Ralmeno OneApp", "MsiExec.exe /I{22222222-2222-2222-2222-222222222222}")
        File.WriteAllText("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe", "")
        Using wizard = Machine.Start()
            Machine.Button(wizard, "NextButton").PerformClick()
            Assert.Equal({"msiexec /X{22222222-2222-2222-2222-222222222222}"}, Machine.Log())
            ' The setup file alone is also removed by the click.
            Assert.False(File.Exists("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe"))
            Assert.StartsWith(DownloadPrompt, Machine.Instructions(wizard))
        End Using
    End Sub

    <Fact>
    Public Sub AnEntryWithoutUninstallStringIsPassedOver()
        ' An entry with a matching name but no UninstallString logs nothing, and the wizard still
        ' moves on.
        Machine.AddUninstallEntry("{33333333-3333-3333-3333-333333333333}", "Ralmeno OneApp", Nothing)
        Using wizard = Machine.Start()
            Machine.Button(wizard, "NextButton").PerformClick()
            Assert.Empty(Machine.Log())
            Assert.StartsWith(DownloadPrompt, Machine.Instructions(wizard))
        End Using
    End Sub

    <Fact>
    Public Sub BackFromTheDownloadPromptReturnsToTheFirstScreen()
        Using wizard = Machine.Start()
            Machine.Button(wizard, "NextButton").PerformClick()
            Machine.Button(wizard, "BackButton").PerformClick()
            Assert.StartsWith("You are about begin the installation process", Machine.Instructions(wizard))
            ' Back is disabled on the first screen.
            Assert.False(Machine.Button(wizard, "BackButton").Enabled)
        End Using
    End Sub
End Class
