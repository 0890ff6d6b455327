''' <summary>
''' Checks the first screen. Start creates the install folder, and the instructions show a new
''' install or a repair depending on whether the msi file is present.
''' </summary>
<Collection("Machine")>
Public Class StartTests
    Private ReadOnly Machine As Machine

    Public Sub New(machine As Machine)
        Me.Machine = machine
        machine.Reset()
    End Sub

    <Fact>
    Public Sub StartMakesTheFoldersAndTellsANewInstallFromARepair()
        Using wizard = Machine.Start()
            Assert.True(Directory.Exists("C:\Ralmeno\OneApp"))
            Assert.StartsWith("You are about begin the installation process", Machine.Instructions(wizard))
        End Using
        ' An empty msi file is enough for the second wizard to show the repair text.
        File.WriteAllText("c:\Ralmeno\OneApp\RalmenoOneApp.msi", "")
        Using wizard = Machine.Start()
            Assert.StartsWith("It appears as though the Ralmeno OneApp is currently installed", Machine.Instructions(wizard))
        End Using
    End Sub
End Class
