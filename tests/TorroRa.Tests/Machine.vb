' The machine that the tests run the wizard on: one run folder, made fresh for each test.
<CollectionDefinition("Machine")>
Public Class Machine
    Implements ICollectionFixture(Of Machine), IDisposable

    Public ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "torrora-tests-" & Process.GetCurrentProcess().Id)

    Public Sub New()
        Directory.CreateDirectory(Run)
        Directory.SetCurrentDirectory(Run)
    End Sub

    ' Removes what an earlier test left in the run folder.
    Public Sub Reset()
        For Each entry As String In Directory.GetFileSystemEntries(Run, "?:\Ralmeno*")
            If Directory.Exists(entry) Then Directory.Delete(entry) Else File.Delete(entry)
        Next
    End Sub

    ' Makes and shows Form1 as the program does, in the run folder.
    Public Function Start() As Form1
        Dim wizard As New Form1()
        wizard.Show()
        Application.DoEvents()
        Return wizard
    End Function

    Public Shared Function Instructions(wizard As Form) As String
        Return wizard.Controls.Find("InstallInstructions", True)(0).Text
    End Function

    Public Shared Function Button(wizard As Form, name As String) As Button
        Return CType(wizard.Controls.Find(name, True)(0), Button)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.SetCurrentDirectory(Path.GetTempPath())
    End Sub
End Class
