' The machine that the tests run the wizard on, as the README's start makes it: a run folder laid
' out by stubs/windows-host.sh, made fresh for each test, and the download stand-in.
<CollectionDefinition("Machine")>
Public Class Machine
    Implements ICollectionFixture(Of Machine), IDisposable

    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    Public ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "torrora-tests-" & Process.GetCurrentProcess().Id)
    Const UninstallKey As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall"
    Private ReadOnly DownloadServer As Process

    Public Sub New()
        Execute("bash", $"""{Root}/stubs/windows-host.sh"" ""{Run}""")
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Run, "registry"))
        Directory.SetCurrentDirectory(Run)
        DownloadServer = Process.Start(New ProcessStartInfo("bash", $"""{Root}/stubs/download-server.sh""") With {.UseShellExecute = False})
        For attempt As Integer = 1 To 300
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", 443)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Sub Execute(command As String, arguments As String)
        Using child = Process.Start(New ProcessStartInfo(command, arguments) With {.UseShellExecute = False})
            child.WaitForExit()
            If child.ExitCode <> 0 Then Throw New InvalidOperationException($"{command} {arguments} failed")
        End Using
    End Sub

    ' Removes what an earlier test left: its wizard's windows on the display, files in the run
    ' folder and entries in the registry.
    Public Sub Reset()
        Application.DoEvents()
        For Each entry As String In Directory.GetFileSystemEntries(Run, "?:\Ralmeno*")
            If Directory.Exists(entry) Then Directory.Delete(entry) Else File.Delete(entry)
        Next
        File.Delete("host.log")
        Using uninstall = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(UninstallKey, True)
            For Each name As String In uninstall.GetSubKeyNames()
                uninstall.DeleteSubKeyTree(name)
            Next
        End Using
    End Sub

    Public Sub AddUninstallEntry(name As String, displayName As String, uninstallString As String)
        Using entry = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(UninstallKey & "\" & name)
            entry.SetValue("DisplayName", displayName)
            If uninstallString IsNot Nothing Then entry.SetValue("UninstallString", uninstallString)
        End Using
    End Sub

    ' What the msiexec and setup stand-ins recorded.
    Public Function Log() As String()
        Return If(File.Exists("host.log"), File.ReadAllLines("host.log"), New String() {})
    End Function

    ' Makes and shows Form1 as the program does, in the run folder.
    Public Function Start() As Form1
        Dim wizard As New Form1()
        wizard.Show()
        Application.DoEvents()
        Return wizard
    End Function

    Public Function Instructions(wizard As Form) As String
        Return wizard.Controls.Find("InstallInstructions", True)(0).Text
    End Function

    Public Function Button(wizard As Form, name As String) As Button
        Return CType(wizard.Controls.Find(name, True)(0), Button)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Execute("kill", DownloadServer.Id.ToString())
        DownloadServer.WaitForExit()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Execute("umount", Run)
    End Sub
End Class
