''' <summary>
''' Drives the wizard form from Machine.Start through its download, setup and back steps by clicking
''' its buttons on the test thread. After each step it checks the instructions text, the files saved
''' in the install folder and the lines that Machine.Log reads from host.log. The constructor calls
''' Machine.Reset, so each test starts with a cleared run folder and registry. The shared "Machine"
''' collection keeps these tests from running in parallel with the other classes that use the same
''' folder.
''' </summary>
<Collection("Machine")>
Public Class InstallTests
    ''' <summary>
    ''' Matched with StartsWith, so only the opening of the instructions text has to agree.
    ''' </summary>
    Const Completed As String = "The download of the installation files has completed."
    Const Installed As String = "The Ralmeno OneApp is now installed."
    Private ReadOnly Machine As Machine

    Public Sub New(machine As Machine)
        Me.Machine = machine
        ' xUnit makes a new instance for each test, while the Machine fixture is shared, so this
        ' clears what the previous test left behind.
        machine.Reset()
    End Sub

    ''' <summary>
    ''' PerformClick runs the handler synchronously, so when the loop ends the wizard has taken
    ''' times steps; a times of 0 clicks nothing.
    ''' </summary>
    Private Sub ClickNext(wizard As Form, times As Integer)
        For click As Integer = 1 To times
            Machine.Button(wizard, "NextButton").PerformClick()
        Next
    End Sub

    <Fact>
    Public Sub NextDownloadsBothSetupFiles()
        Using wizard = Machine.Start()
            ' The first click moves from the first screen to the download prompt, and the second
            ' click runs the download.
            ClickNext(wizard, 2)
            Dim served = Path.Combine(Machine.Root, "stubs/downloads/Ralmeno OneApp")
            ' The bytes are compared with the served files; setup.exe is saved under a different
            ' file name.
            Assert.Equal(File.ReadAllBytes(Path.Combine(served, "RalmenoOneApp.msi")), File.ReadAllBytes("c:\Ralmeno\OneApp\RalmenoOneApp.msi"))
            Assert.Equal(File.ReadAllBytes(Path.Combine(served, "setup.exe")), File.ReadAllBytes("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe"))
            Assert.StartsWith(Completed, Machine.Instructions(wizard))
        End Using
    End Sub

    <Fact>
    Public Sub NextClickedAgainDuringTheDownloadRunsNoSetup()
        Using wizard = Machine.Start()
            ClickNext(wizard, 1)
            Dim nextButton = Machine.Button(wizard, "NextButton")
            ' the second click waits in the queue, which the download's DoEvents empties
            wizard.BeginInvoke(New Action(AddressOf nextButton.PerformClick))
            nextButton.PerformClick()
            Assert.StartsWith(Completed, Machine.Instructions(wizard))
            ' An empty log shows that the queued second click, handled while the download was
            ' still running, started no setup.
            Assert.Empty(Machine.Log())
        End Using
    End Sub

    <Fact>
    Public Sub AFailedDownloadCanBeTriedAgain()
        Using wizard = Machine.Start()
            ClickNext(wizard, 1)
            ' A directory in place of the setup file makes saving it fail; deleting the directory
            ' lets the next click on the same screen try the download again.
            Directory.CreateDirectory("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe")
            ClickNext(wizard, 1)
            Assert.StartsWith("The download of the installation files failed", Machine.Instructions(wizard))
            Directory.Delete("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe")
            ClickNext(wizard, 1)
            Assert.StartsWith(Completed, Machine.Instructions(wizard))
        End Using
    End Sub

    <Fact>
    Public Sub NextRunsTheSetupAndBackReturnsToTheInstallPrompt()
        Using wizard = Machine.Start()
            ' The third click runs the setup, after which Next is disabled.
            ClickNext(wizard, 3)
            Assert.Equal({"setup ran"}, Machine.Log())
            Assert.StartsWith(Installed, Machine.Instructions(wizard))
            Assert.False(Machine.Button(wizard, "NextButton").Enabled)
            Machine.Button(wizard, "BackButton").PerformClick()
            Assert.StartsWith(Completed, Machine.Instructions(wizard))
            ClickNext(wizard, 1)
            Assert.Equal({"setup ran", "setup ran"}, Machine.Log())
        End Using
    End Sub

    <Fact>
    Public Sub ASecondInstallInTheSameRunFolderGoesThrough()
        Using wizard = Machine.Start()
            ClickNext(wizard, 3)
        End Using
        Using wizard = Machine.Start()
            ClickNext(wizard, 3)
            Assert.StartsWith(Installed, Machine.Instructions(wizard))
        End Using
        ' The log spans both wizards because Reset runs only in the constructor; the msi left by
        ' the first install makes the second wizard's first Next uninstall it.
        Assert.Equal({"setup ran", "msiexec /x c:\Ralmeno\OneApp\RalmenoOneApp.msi", "setup ran"}, Machine.Log())
    End Sub

    <Fact>
    Public Sub CancelEndsTheWizard()
        ' The program runs in its own mono process so that its Cancel exit can be seen through the
        ' exit code.
        Using wizard = Process.Start(New ProcessStartInfo("mono", $"""{Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TorroRa.exe")}""") With {.UseShellExecute = False})
            ' timeout bounds the wait at 30 seconds; --sync waits for a visible window named
            ' exactly Cancel, and Execute throws if xdotool or timeout exits non-zero.
            Machine.Execute("timeout", "30 xdotool search --sync --onlyvisible --name ^Cancel$ mousemove --window %1 10 10 click 1")
            Assert.True(wizard.WaitForExit(30000))
            Assert.Equal(0, wizard.ExitCode)
        End Using
    End Sub
End Class
