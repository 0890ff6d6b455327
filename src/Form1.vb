Imports System.IO
Imports System.Net
''' <summary>
''' Main window of a setup wizard. InstallStep selects which stage NextButton_Click runs next.
''' SyleRiaUser decides whether every process it starts runs under the SetupAdmin domain account.
''' </summary>
Public Class Form1
    ''' <summary>
    ''' Wizard stage, from 1 to 6. Odd steps (1, 3, 5) do work, set the odd step plus one, and then
    ''' call NextButton_Click again. Even steps only update the prompt and wait for the next click.
    ''' </summary>
    Dim InstallStep As Integer = 1
    ''' <summary>
    ''' Set in Form1_Load only when the signed-in account is in the corpdomain domain and is not
    ''' setupadmin. When it is true, each ProcessStartInfo built here gets SetupAdmin credentials.
    ''' </summary>
    Dim SyleRiaUser As Boolean = False

    ''' <summary>
    ''' Server certificate callback that accepts a TLS certificate only when the framework reported
    ''' no policy errors at all. A name mismatch, a broken chain or an unavailable certificate makes
    ''' the download fail.
    ''' </summary>
    Private Function ValidateCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' The callback is registered process-wide, before any WebRequest is made, so it covers
        ' both downloads in step 3.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf Me.ValidateCertificate


        ' The principal is captured now and checked for the Administrator role further down to
        ' decide whether to relaunch.
        Dim principal As System.Security.Principal.WindowsPrincipal = New System.Security.Principal.WindowsPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent())
        My.User.InitializeWithWindowsUser()
        Dim parts() As String
        ' The account name is split on the backslash. For example, "CorpDomain\SetupAdmin" gives
        ' {"CorpDomain", "SetupAdmin"}, and both parts are compared in lower case. A name with no
        ' backslash yields one element, so UBound is 0 and SyleRiaUser stays False.
        parts = Split(My.User.Name, "\")

        If parts(0).ToLower = "corpdomain" Then

            If UBound(parts) > 0 Then 'the name includes a user part
                If parts(1).ToLower <> "setupadmin" Then SyleRiaUser = True

            End If
        End If

        ' MkDir throws when the folder already exists, so the error is swallowed. The parent
        ' folder must be created before the subfolder on the next call.
        Try
            MkDir("C:\Ralmeno")
        Catch ex As Exception

        End Try


        Try
            MkDir("C:\Ralmeno\OneApp")
        Catch ex As Exception

        End Try

        ' Dir returns the matching file name, or an empty string when the file is absent. A cached
        ' .msi in the install folder is taken to mean the product is already installed.
        If Dir("c:\Ralmeno\OneApp\RalmenoOneApp.msi", FileAttribute.Normal) > "" Then
            InstallInstructions.Text = $"It appears as though the Ralmeno OneApp is currently installed.  Click the ""Next"" button to repair the currently installed version or to check for the latest version."

        Else
            InstallInstructions.Text = $"You are about begin the installation process for the Ralmeno OneApp.  Click the ""Next"" button To begin downloading And installing the OneApp setup files."

        End If

        Dim processInfo As ProcessStartInfo

        ' Relaunch description pointing at this program's own CodeBase, which is a file URI.
        ' UseShellExecute is True, so the shell can open it.
        processInfo = New ProcessStartInfo(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)

        ' Include command line arguments if appropriate.
        Dim args() As String = Environment.GetCommandLineArgs()

        Dim argstring As String

        argstring = ""
        ' The loop starts at 1 to skip args(0), which is the executable itself. For example, {exe,
        ' "/a", "b"} becomes "/a b " and Trim makes it "/a b".
        For i As Integer = 1 To UBound(args)
            argstring = argstring & args(i) & " "

        Next i

        processInfo.Arguments = argstring.Trim

        ' Start the new process.
        processInfo.UseShellExecute = True

        ' Only a non-administrator relaunches itself. A copy running from a path containing
        ' "/Debug/" skips the relaunch and carries on unelevated.
        If Not principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator) Then
            ' The program is not running as administrator.
            If InStr(System.Reflection.Assembly.GetExecutingAssembly().CodeBase, "/Debug/") > 0 Then

            Else

                ' Passing credentials requires UseShellExecute = False. FileName is switched to
                ' ExecutablePath because a plain file path is needed instead of the CodeBase URI.
                If SyleRiaUser Then
                    processInfo.Domain = "corpdomain"
                    processInfo.UserName = "SetupAdmin"
                    Dim password As New System.Security.SecureString
                    For Each C As Char In "PASSWORD_PLACEHOLDER"
                        password.AppendChar(C)
                    Next
                    processInfo.Password = password
                    processInfo.UseShellExecute = False
                    processInfo.FileName = Application.ExecutablePath

                End If
                ' The "runas" verb requests elevation through the shell. It takes effect only on
                ' the UseShellExecute = True path; in the credential branch the copy simply runs
                ' as SetupAdmin.
                processInfo.Verb = "runas"
                ' Start the new process.
                Try
                    ' If the start succeeds, End terminates this instance so only the relaunched
                    ' copy continues. If Start throws, this unelevated instance stays open.
                    Process.Start(processInfo)
                    End
                Catch ex As Exception
                    ' The user refused to allow privileges elevation.
                    ' Do nothing and return directly ...
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' End stops the application at once, even in the middle of a download or while waiting on a
    ''' child process.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        End
    End Sub

    ''' <summary>
    ''' Each click runs the Case for the current InstallStep. Working steps set the following step
    ''' and call this method recursively, so the next stage starts without another click. Failures
    ''' in steps 3 and 5 reset InstallStep so the next click retries the same step.
    ''' </summary>
    Private Sub NextButton_Click(sender As Object, e As EventArgs) Handles NextButton.Click

        Dim fileReq As WebRequest
        Dim fileResp As WebResponse = Nothing

        Dim reader As BinaryReader
        Dim writer As BinaryWriter = Nothing
        Dim fs As Stream
        Dim outFile As Stream
        Dim setupBytes(1000) As Byte

        Select Case InstallStep
            Case 1
                BackButton.Enabled = True
                NextButton.Enabled = False
                InstallInstructions.Text = $"Uninstalling previous version of the Annawware OneApp"
                ' InstallStep is set to 2 before the recursive call at the end of this Case, so
                ' that call runs Case 2.
                InstallStep = 2
                ' DoEvents lets the label repaint before the blocking uninstall starts.
                Application.DoEvents()
                ' When the cached .msi exists, msiexec /x removes the product installed from it.
                ' The code waits for it to finish and then deletes the .msi, so later Dir checks
                ' treat the product as not installed.
                If Dir("c:\Ralmeno\OneApp\RalmenoOneApp.msi", FileAttribute.Normal) > "" Then
                    Application.DoEvents()
                    Dim proc As New ProcessStartInfo()
                    Dim aProcess As New Process()
                    Dim password As New System.Security.SecureString


                    proc.UseShellExecute = False
                    proc.FileName = "c:\windows\system32\msiexec.exe"
                    proc.Arguments = $"/x ""c:\Ralmeno\OneApp\RalmenoOneApp.msi"""
                    proc.WindowStyle = ProcessWindowStyle.Normal


                    If SyleRiaUser Then

                        proc.Domain = "corpdomain"
                        proc.UserName = "SetupAdmin"

                        For Each C As Char In "PASSWORD_PLACEHOLDER"
                            password.AppendChar(C)
                        Next
                        proc.Password = password

                    End If
                    proc.Verb = "runas"


                    'process to uninstall first version of the OneApp


                    aProcess.StartInfo = proc

                    aProcess.Start()

                    aProcess.WaitForExit()

                    File.Delete("c:\Ralmeno\OneApp\RalmenoOneApp.msi")

                Else

                    Dim programName As String = Nothing
                    ' Without a cached .msi, the 32-bit uninstall registry view is searched
                    ' instead. If that key is missing, ?. yields Nothing and the empty array makes
                    ' the loop run zero times.
                    Dim StrUninstall As String = "SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall"
                    ' List all uninstall programs from the registry
                    Using regKeyUninstall As Microsoft.Win32.RegistryKey = _
                      Microsoft.Win32.Registry.LocalMachine.OpenSubKey(StrUninstall)
                        For Each sName As String In If(regKeyUninstall?.GetSubKeyNames(), New String() {})
                            Using regKey As Microsoft.Win32.RegistryKey = regKeyUninstall.OpenSubKey(sName)
                                Try

                                    ' Any exception while reading one entry, such as a missing
                                    ' UninstallString, is swallowed and the next subkey is tried.
                                    If regKey.GetValue("DisplayName") = "Ralmeno OneApp" Then
                                        ' Replacing /I with /X turns the stored install command
                                        ' into an uninstall. For example, "MsiExec.exe /I{id}"
                                        ' becomes "MsiExec.exe /X{id}". After the split on spaces,
                                        ' only parts(0) and parts(1) are used.
                                        Dim strUninstallPackage As String = regKey.GetValue("UninstallString").ToString.Replace("/I", "/X")
                                        Dim proc As New ProcessStartInfo
                                        Dim aProcess As New Process()
                                        Dim password As New System.Security.SecureString

                                        proc.UseShellExecute = False
                                        Dim parts() As String
                                        parts = strUninstallPackage.Split(" "c)

                                        proc.FileName = parts(0)
                                        proc.Arguments = parts(1)

                                        proc.WindowStyle = ProcessWindowStyle.Normal



                                        If SyleRiaUser Then

                                            proc.Domain = "corpdomain"
                                            proc.UserName = "SetupAdmin"

                                            For Each C As Char In "PASSWORD_PLACEHOLDER"
                                                password.AppendChar(C)
                                            Next
                                            proc.Password = password

                                        End If
                                        proc.Verb = "runas"


                                        aProcess.StartInfo = proc

                                        aProcess.Start()

                                        aProcess.WaitForExit()

                                        ' After the first matching entry has been uninstalled, the
                                        ' old setup executable is deleted and the search stops.
                                        File.Delete("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe")
                                        Exit For

                                    End If

                                Catch ex As Exception

                                End Try


                            End Using
                        Next

                    End Using


                End If

                ' Runs Case 2, which re-enables Next and asks the user to start the download.
                NextButton_Click(sender, e)

            Case 2
                NextButton.Enabled = True
                InstallInstructions.Text = $"Click the ""Next"" button to download the latest version of the Ralmeno OneApp.  You must have a working internet connection."
                InstallStep = 3
            Case 3
                ' Both files are downloaded inside one Try. InstallStep is already 4 so the
                ' closing recursion shows the completion prompt. Any failure sets it back to 3.
                InstallInstructions.Text = "Downloading the install files (1 of 2)"
                InstallStep = 4
                NextButton.Enabled = False
                ProgressBar1.Value = 0
                ProgressBar1.Visible = True
                Application.DoEvents()
                Try
                    ' The old files are removed first because FileMode.CreateNew below throws if
                    ' the target already exists. Errors for files that are not there are ignored.
                    Kill("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe")
                Catch ex As Exception

                End Try

                Try
                    Kill("c:\Ralmeno\OneApp\RalmenoOneApp.msi")
                Catch ex As Exception

                End Try

                Try
                    fileReq = WebRequest.Create("https://downloads.example/Ralmeno OneApp/RalmenoOneApp.msi")

                    ' The timeout is in milliseconds: 120000 is two minutes for GetResponse.
                    fileReq.Timeout = 120000

                    fileResp = fileReq.GetResponse()
                    ' ContentLength is -1 when the server sends no length, so a fixed maximum is
                    ' used for the bar instead.
                    If fileResp.ContentLength < 0 Then

                        ProgressBar1.Maximum = 100000

                    Else
                        ProgressBar1.Maximum = fileResp.ContentLength

                    End If

                    fs = fileResp.GetResponseStream
                    reader = New BinaryReader(fs)

                    outFile = New FileStream("c:\Ralmeno\OneApp\RalmenoOneApp.msi", FileMode.CreateNew)
                    writer = New BinaryWriter(outFile)

                    setupBytes = reader.ReadBytes(1000)

                    ' ReadBytes returns at most 1000 bytes, a shorter array near the end, and an
                    ' empty array once the stream is exhausted, which ends the loop.
                    Do While setupBytes.Length > 0
                        Try
                            ' The bar advances 1000 per chunk, and overshooting Maximum throws,
                            ' which is swallowed. For example, a 2500-byte file sets Maximum 2500;
                            ' the chunks are 1000, 1000 and 500, and the third step to 3000
                            ' throws, leaving the bar at 2000.
                            ProgressBar1.Value = ProgressBar1.Value + 1000
                        Catch ex As Exception

                        End Try

                        writer.Write(setupBytes)

                        setupBytes = reader.ReadBytes(1000)
                        ' DoEvents keeps the window painting during the read loop.
                        Application.DoEvents()
                    Loop

                    ' The first file is closed before the same variables are reused for the second
                    ' download.
                    writer.Close()
                    outFile.Close()
                    fileResp.Close()
                    Application.DoEvents()
                    InstallInstructions.Text = "Downloading the install files (2 of 2)"
                    ProgressBar1.Value = 0
                    Application.DoEvents()
                    fileReq = WebRequest.Create("https://downloads.example/Ralmeno OneApp/setup.exe")

                    fileReq.Timeout = 120000

                    fileResp = fileReq.GetResponse()
                    If fileResp.ContentLength < 0 Then

                        ProgressBar1.Maximum = 100000

                    Else
                        ProgressBar1.Maximum = fileResp.ContentLength

                    End If
                    Application.DoEvents()

                    fs = fileResp.GetResponseStream
                    reader = New BinaryReader(fs)

                    outFile = New FileStream("c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe", FileMode.CreateNew)
                    writer = New BinaryWriter(outFile)

                    setupBytes = reader.ReadBytes(1000)

                    Do While setupBytes.Length > 0
                        Try
                            ProgressBar1.Value = ProgressBar1.Value + 1000
                        Catch ex As Exception

                        End Try

                        writer.Write(setupBytes)

                        setupBytes = reader.ReadBytes(1000)
                        Application.DoEvents()
                    Loop

                    writer.Close()
                    outFile.Close()
                    fileResp.Close()
                Catch ex As Exception
                    ' A failure in either download returns to step 3. A retry then deletes the
                    ' partial files and starts both downloads again.
                    ProgressBar1.Visible = False
                    InstallInstructions.Text = $"The download of the installation files failed ({ex.Message}).  Click the ""Next"" button to try again."
                    InstallStep = 3
                    NextButton.Enabled = True
                    Exit Sub
                Finally
                    ' Finally runs on success and on the Exit Sub path. It closes whichever writer
                    ' and response an exception left open.
                    If writer IsNot Nothing Then writer.Close()
                    If fileResp IsNot Nothing Then fileResp.Close()
                End Try
                ' Shows a full bar regardless of how far the chunk count reached.
                ProgressBar1.Value = ProgressBar1.Maximum

                NextButton_Click(sender, e)
            Case 4
                ProgressBar1.Visible = False
                NextButton.Enabled = True
                InstallInstructions.Text = "The download of the installation files has completed.  Click the ""Next"" buton to install the lastest version of the Ralmeno OneApp"
                InstallStep = 5
            Case 5
                ' Runs the downloaded setup executable with a hidden window and waits for it to
                ' exit. InstallStep is set to 6 first so a successful recursion shows the finished
                ' message.
                InstallInstructions.Text = "Launching the Ralmeno OneApp installation process"
                InstallStep = 6
                Application.DoEvents()
                Dim proc As New ProcessStartInfo
                Dim aProcess As New Process()
                Dim password As New System.Security.SecureString

                If SyleRiaUser Then

                    proc.Domain = "corpdomain"
                    proc.UserName = "SetupAdmin"

                    For Each C As Char In "PASSWORD_PLACEHOLDER"
                        password.AppendChar(C)
                    Next
                    proc.Password = password

                End If

                ' UseShellExecute = False is needed when the SetupAdmin credentials are set. With
                ' it, the "runas" verb has no effect.
                proc.UseShellExecute = False
                proc.Verb = "runas"

                proc.FileName = "c:\Ralmeno\OneApp\RalmenoOneApp Setup.exe"


                proc.WindowStyle = ProcessWindowStyle.Hidden


                aProcess.StartInfo = proc

                aProcess.Start()

                aProcess.WaitForExit()
                ' A nonzero exit code puts InstallStep back at 5 so the next click reruns setup.
                ' An exit code of 0 continues to Case 6.
                If aProcess.ExitCode <> 0 Then
                    InstallInstructions.Text = $"The Ralmeno OneApp setup did not complete (exit code {aProcess.ExitCode}).  Click the ""Next"" button to try again."
                    InstallStep = 5
                    Exit Sub
                End If

                NextButton_Click(sender, e)
            Case 6
                InstallInstructions.Text = $"The Ralmeno OneApp is now installed.  You should have an icon on your desktop."
                NextButton.Enabled = False
                Application.DoEvents()

        End Select

    End Sub

    ''' <summary>
    ''' From step 2 or 3, Back returns to step 1 with the same installed-or-not prompt that
    ''' Form1_Load builds. From step 6 it returns to step 5 so setup can be run again. Steps 4 and 5
    ''' are ignored.
    ''' </summary>
    Private Sub BackButton_Click(sender As Object, e As EventArgs) Handles BackButton.Click

        Select Case InstallStep

            Case 2, 3
                ' Back is disabled because step 1 has no earlier stage. It is enabled again when
                ' Case 1 of NextButton_Click runs.
                BackButton.Enabled = False
                ProgressBar1.Visible = False


                If Dir("c:\Ralmeno\OneApp\RalmenoOneApp.msi", FileAttribute.Normal) > "" Then

                    InstallInstructions.Text = $"It appears as though the Ralmeno OneApp is currently installed.  Click the ""Next"" button to repair the currently installed version or to check for the latest version."

                Else
                    InstallInstructions.Text = $"You are about begin the installation process for the Ralmeno OneApp.  Click the ""Next"" button To begin downloading And installing the OneApp setup files."

                End If

                InstallStep = 1
            Case 6
                InstallInstructions.Text = "The download of the installation files has completed.  Click the ""Next"" buton to install the lastest version of the Ralmeno OneApp"
                InstallStep = 5
                ' Re-enables Next, which Case 6 turned off, so the setup launch in step 5 can be
                ' clicked again.
                NextButton.Enabled = True
                Application.DoEvents()
        End Select


    End Sub

End Class
