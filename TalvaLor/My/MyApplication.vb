' Handles application events. Startup shows a splash screen and runs five timed steps that fill
' the shared modMain path fields, create the app-data and Temp folders, run an update check and
' delete a leftover workbook, so later code can read those fields once Startup returns. Network
' changes update modMain.NetworkExists and tell the user. Unhandled exceptions are reported and
' the process ends. A second launch is handled by asking the user, then reporting any /input=
' argument.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim splashText As String
            Dim sysInfo As New WMI
            ' Startup runs on the UI thread before the main form exists, so each DoEvents call
            ' lets the splash screen repaint.
            My.Forms.fSplashScreen.Show()
            My.Application.DoEvents()
            splashText = My.Forms.fSplashScreen.Copyright.Text & vbCrLf
            My.Application.DoEvents()
            ' The loop runs the steps strictly in order. Each step sleeps one second before
            ' updating the status text, so with the final sleep the splash stays up at least six
            ' seconds.
            For stepNo As Integer = 1 To 5
                Select Case stepNo
                    Case 1
                        Threading.Thread.Sleep(1000)
                        My.Forms.fSplashScreen.Copyright.Text = splashText & "Opening"
                        My.Application.DoEvents()
                        modMain.sCommand = Command()
                        ' Keeps the Windows directory up to and including its colon, so
                        ' "C:\Windows" gives "C:". With no colon, InStr returns 0 and CDrive
                        ' becomes empty.
                        modMain.CDrive = Left(sysInfo.WindowsDirectory, InStr(sysInfo.WindowsDirectory, ":"))
                        modMain.AppData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                        ' The trailing backslash makes appending the folder name below form a
                        ' valid path.
                        If Right(modMain.AppData, 1) <> "\" Then modMain.AppData &= "\"
                        modMain.AppData &= "MELSAVIA\"
                        If Not My.Computer.FileSystem.DirectoryExists(modMain.AppData) Then MkDir(modMain.AppData)
                    Case 2
                        Threading.Thread.Sleep(1000)
                        My.Forms.fSplashScreen.Copyright.Text = splashText & "Initialising"
                        My.Application.DoEvents()
                        ' Depends on CDrive from step 1, giving "C:\Temp\" in the example above.
                        If Not System.IO.Directory.Exists(modMain.CDrive & "\Temp\") Then MkDir(modMain.CDrive & "\Temp\")
                    Case 3
                        Threading.Thread.Sleep(1000)
                        My.Forms.fSplashScreen.Copyright.Text = splashText & "Checking for updates"
                        My.Application.DoEvents()
                        modUpdateLog.UpdateCheck(False)
                    Case 4
                        Threading.Thread.Sleep(1000)
                        My.Forms.fSplashScreen.Copyright.Text = splashText & "Loading"
                        My.Application.DoEvents()
                        ' A delete that fails, for example because the file is open, is swallowed
                        ' so startup still continues.
                        If System.IO.File.Exists(modMain.AppData & "MELSAVIA DB Utility.xlsm") Then
                            Try
                                Kill(modMain.AppData & "MELSAVIA DB Utility.xlsm")
                            Catch ex As Exception
                            End Try
                        End If
                    Case 5
                        Threading.Thread.Sleep(1000)
                        My.Forms.fSplashScreen.Copyright.Text = splashText & "Starting"
                        My.Application.DoEvents()
                End Select
            Next
            Threading.Thread.Sleep(1000)
            My.Forms.fSplashScreen.Close()
            My.Forms.fSplashScreen.Dispose()
        End Sub

        Private Sub MyApplication_NetworkAvailabilityChanged(sender As Object, e As Devices.NetworkAvailableEventArgs) Handles Me.NetworkAvailabilityChanged
            ' NetworkExists is kept in step with the system's report for other code to check.
            If e.IsNetworkAvailable Then
                modMain.NetworkExists = True
                modMain.msgBox.Box("The network connection is now available", "Normal Service", modMain.msgBox.BtnOK, modMain.msgBox.IdCritical)
            Else
                modMain.NetworkExists = False
                modMain.msgBox.Box("The network connection is no longer available" & vbCrLf & "Please wait for the network to re-connect", "Please be patient", modMain.msgBox.BtnOK, modMain.msgBox.IdCritical)
            End If
        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            ' The exception's message, target site and source are shown, then End stops the
            ' process at once without normal shutdown.
            modMain.msgBox.Box("An unexpected error has occurred" & vbCrLf & vbCrLf & e.Exception.Message & vbCrLf & "at " & e.Exception.TargetSite.ToString() & vbCrLf & "in " & e.Exception.Source, "Nowhere to go", modMain.msgBox.BtnOK, modMain.msgBox.IdCritical)
            modMain.msgBox.Box("The program will now close", "Bye", modMain.msgBox.BtnOK, modMain.msgBox.IdInformation)
            End
        End Sub

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            Dim prefix As String = "/input="
            Dim inputName As String = ""
            ' This event runs in the instance that is already running. Answering No leaves it
            ' untouched.
            If modMain.msgBox.AnsNo = modMain.msgBox.Box("MELSAVIA DB Utility is already running" & vbCrLf & "Start another copy?", "Duplicate Run", modMain.msgBox.BtnYes + modMain.msgBox.BtnNo, modMain.msgBox.IdQuestion) Then
                Return
            End If
            For Each arg As String In e.CommandLine
                ' The prefix match ignores case, and the last matching argument wins, so
                ' "/Input=abc" gives "abc".
                If arg.ToLower().StartsWith(prefix) Then inputName = arg.Remove(0, prefix.Length)
            Next
            ' Whichever message is shown, the End below then terminates this already-running
            ' instance.
            If inputName = "" Then
                modMain.msgBox.Box("No input name", "MELSAVIA MsgBox", 0, 0)
            Else
                modMain.msgBox.Box("Input name: " & inputName, "MELSAVIA MsgBox", 0, 0)
            End If
            End
        End Sub

    End Class

End Namespace
