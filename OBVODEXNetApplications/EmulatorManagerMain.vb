' Reads command-line switches to choose one action, then zips, unzips or appends to ".dvtzip"
' archives, launches the emulator on a file, or opens the manager window. Main checks that the
' second argument names an existing file or folder. One Process_ helper sets action and destPath
' from the argument count, and Main then dispatches on action. The module fields carry this state
' between steps. Long actions start ShowWaitDialog on a second thread and must end with
' CloseWaitDialog, which waits for that dialog's window before closing it.
Imports OBVODEX.Net.Utils.ObvodexZip.Zip
Imports System.IO
Imports System.Threading

Module EmulatorManagerMain

    Dim WithEvents procIntellect As Process
    Dim action As EMAction
    Dim srcPath, destPath As String
    Dim numArgs As Integer
    Dim ni As NotifyIcon
    Dim waitType As WaitDialogType
    Dim wd As WaitDialog

    <STAThread()> _
    Public Sub Main(ByVal args() As String)
        ' With exactly one argument neither branch below runs, so action and srcPath keep whatever
        ' values the fields start with.
        numArgs = args.Length
        If numArgs > 1 Then
            ' The target of every switch must already exist as a file or a folder; otherwise
            ' nothing is done.
            Dim fileExists As Boolean = File.Exists(args(1))
            Dim pathExists As Boolean = Directory.Exists(args(1))
            If fileExists Or pathExists Then
                srcPath = args(1)
                ' Each helper checks numArgs itself. With a count it doesn't accept, it leaves
                ' action unchanged.
                Select Case args(0)
                    Case "-u"
                        Process_u(args)
                    Case "-z"
                        Process_z(args)
                    Case "-a"
                        Process_a(args)
                    Case "-i"
                        Process_i(args)
                    Case "-e"
                        Process_e(args)
                    Case Else
                        action = EMAction.DoNothing
                End Select
            Else
                action = EMAction.DoNothing
            End If
        ElseIf numArgs = 0 Then
            srcPath = String.Empty
            destPath = String.Empty
            action = EMAction.OpenEM
        End If

        Select Case action
            Case EMAction.OpenEM, EMAction.OpenInEmulatorManager
                Process_Action_OpenEM()
            Case EMAction.OpenInIntellect
                Process_Action_OpenInIntellect()
            ' These cases have no statements, so for these actions Main returns without further
            ' work.
            Case EMAction.SendToOBVODEX
            Case EMAction.Zip, EMAction.Unzip, EMAction.AddZip
                Select Case action
                    Case EMAction.Zip
                        Process_Action_Zip()
                    Case EMAction.Unzip
                        Process_Action_Unzip()
                    Case EMAction.AddZip
                        Process_Action_AddZip()
                End Select
            Case EMAction.ZipTo, EMAction.UnzipTo, EMAction.AddZipTo
            Case EMAction.DoNothing
                'Do nothing... nothing to do
        End Select
    End Sub

    Private Sub Process_u(ByVal args() As String)
        If numArgs = 2 Then
            ' With no target, the archive is extracted beside itself, e.g. "C:\a\b.dvtzip" gives
            ' destPath "C:\a".
            destPath = Path.GetDirectoryName(srcPath)
            action = EMAction.Unzip
        ElseIf numArgs = 3 Then
            ' A third argument of "-p" selects the matching "To" action and leaves destPath empty.
            If args(2).Equals("-p") Then
                destPath = String.Empty
                action = EMAction.UnzipTo
            Else
                destPath = args(2)
                action = EMAction.Unzip
            End If
        End If
    End Sub

    Private Sub Process_z(ByVal args() As String)
        If numArgs = 2 Then
            ' TrimEnd drops a trailing separator so a folder gets a name of its own, e.g.
            ' "C:\a\dir\" becomes "C:\a\dir" and then "C:\a\dir.dvtzip". A file "C:\a\f.txt"
            ' becomes "C:\a\f.dvtzip".
            destPath = Path.ChangeExtension(srcPath.TrimEnd(Path.DirectorySeparatorChar), ".dvtzip")
            action = EMAction.Zip
        ElseIf numArgs = 3 Then
            If args(2).Equals("-p") Then
                destPath = String.Empty
                action = EMAction.ZipTo
            Else
                ' An explicit target is also forced to the ".dvtzip" extension, e.g. "out.zip"
                ' becomes "out.dvtzip".
                destPath = Path.ChangeExtension(args(2).TrimEnd(Path.DirectorySeparatorChar), ".dvtzip")
                action = EMAction.Zip
            End If
        End If
    End Sub

    Private Sub Process_a(ByVal args() As String)
        ' Appending needs exactly three arguments, because the archive to add to must be named.
        If numArgs = 3 Then
            If args(2).Equals("-p") Then
                destPath = String.Empty
                action = EMAction.AddZipTo
            Else
                destPath = args(2)
                action = EMAction.AddZip
            End If
        End If
    End Sub

    Private Sub Process_i(ByVal args() As String)
        If numArgs = 2 Then
            destPath = String.Empty
            action = EMAction.OpenInIntellect
        End If
    End Sub

    Private Sub Process_e(ByVal args() As String)
        If numArgs = 2 Then
            destPath = String.Empty
            action = EMAction.OpenInEmulatorManager
        End If
    End Sub

    Private Sub Process_Action_Zip()
        ' If the user declines, the method returns before the wait dialog starts, so there is no
        ' dialog to close.
        If File.Exists(destPath) Then
            If Not ConfirmOverwrite(destPath) Then
                'The user chose not to overwrite the files.
                Exit Sub
            End If
        End If
        ' waitType must be set before the thread starts, because ShowWaitDialog reads it there.
        waitType = WaitDialogType.Zipping
        Dim t As New Thread(AddressOf ShowWaitDialog)
        t.Start()

        ' The archive is built in a temporary file and only moved onto destPath at the end, once
        ' it is complete. A failed one is deleted, and an old archive stays as it was.
        Dim outPath As String = Path.GetTempFileName
        Dim z As New FastZip(outPath)
        Dim zipped As Boolean = True
        If File.Exists(srcPath) Then
            z.RelativePath = Path.GetDirectoryName(srcPath)
            Try
                z.CreateZip(srcPath, Nothing)
            Catch
                zipped = False
            End Try
        ElseIf Directory.Exists(srcPath) Then
            z.RelativePath = Path.GetDirectoryName(srcPath)
            Try
                z.CreateZip(srcPath, True, Nothing, Nothing)
            Catch
                zipped = False
            End Try
        End If
        If zipped Then
            ' File.Move fails if destPath exists, so the old archive, which the user agreed to
            ' replace, is removed first.
            File.Delete(destPath)
            File.Move(outPath, destPath)
        Else
            File.Delete(outPath)
        End If

        CloseWaitDialog()
    End Sub

    Private Sub Process_Action_Unzip()
        waitType = WaitDialogType.Unzipping
        Dim t As New Thread(AddressOf ShowWaitDialog)
        t.Start()

        ' Extraction runs only into an existing folder and only for an exact, case-sensitive
        ' ".dvtzip" extension. Otherwise the wait dialog just opens and closes. Extraction errors
        ' are swallowed.
        If Directory.Exists(destPath) AndAlso Path.GetExtension(srcPath).Equals(".dvtzip") Then
            Dim z As New FastZip(srcPath)
            Try
                ' ConfirmOverwrite is the prompt callback for files that already exist, so the
                ' user is asked once per conflicting file.
                z.ExtractZip(destPath, FastZip.Overwrite.Prompt, AddressOf ConfirmOverwrite, Nothing, Nothing)
            Catch
            End Try
        End If

        CloseWaitDialog()
    End Sub

    Private Sub Process_Action_AddZip()
        waitType = WaitDialogType.Zipping
        Dim t As New Thread(AddressOf ShowWaitDialog)
        t.Start()

        ' Appending only happens to an archive that already exists, and any error is ignored.
        If File.Exists(destPath) Then
            Dim z As New FastZip(destPath)
            If File.Exists(srcPath) Then
                z.RelativePath = Path.GetDirectoryName(srcPath)
                Try
                    z.AppendFile(srcPath, Nothing)
                Catch
                End Try
            ElseIf Directory.Exists(srcPath) Then
                z.RelativePath = Path.GetDirectoryName(srcPath)
                Try
                    z.AppendDirectory(srcPath, True, Nothing, Nothing)
                Catch
                End Try
            End If
        End If

        CloseWaitDialog()
    End Sub

    Private Sub Process_Action_OpenInIntellect()
        waitType = WaitDialogType.LaunchingIntellect
        Dim t As New Thread(AddressOf ShowWaitDialog)
        t.Start()

        Dim em As New EmulatorManager
        Dim f As New Specialized.StringCollection
        f.Add(srcPath)
        em.RequestAddFiles(f)

        ' A pid of -1 skips the tray icon and the wait. The wait dialog is closed either way.
        Dim pid As Integer = em.StartEmulator
        CloseWaitDialog()

        If Not pid = -1 Then
            procIntellect = Process.GetProcessById(pid)
            procIntellect.EnableRaisingEvents = True
            LaunchNotification()
            ' The main thread blocks here until the emulator exits, which keeps the tray icon
            ' visible for that whole time. The icon is then disposed.
            procIntellect.WaitForExit()
            ni.Dispose()
        End If
    End Sub

    Private Sub Process_Action_OpenEM()
        ' The form receives the action, so it can tell a plain start (OpenEM) from a "-e" request
        ' for a file (OpenInEmulatorManager). With no arguments, srcPath is empty.
        Dim em As New EmulatorManagerUI(action, srcPath)
        Application.Run(em)
    End Sub

    Private Function ConfirmOverwrite(ByVal targetName As String) As Boolean
        Dim str As New System.Text.StringBuilder
        str.Append("This folder already contains a file named '").Append(Path.GetFileName(targetName)).Append("'")
        str.Append(vbNewLine).Append(vbNewLine).Append("Would you like to replace this file?")
        ' Yes is the default button, so pressing Enter agrees to replace the file.
        Dim r As DialogResult = MessageBox.Show(str.ToString, "Confirm File Replace", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
        If r = DialogResult.Yes Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub LaunchNotification()
        'Only create one NotifyIcon.
        If ni Is Nothing Then
            ni = New NotifyIcon
            ' The icon comes from an embedded resource looked up by its manifest name.
            ni.Icon = New Drawing.Icon(Reflection.Assembly.GetCallingAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.icon.ico"))
            ni.Text = "Emulator Manager"
            ni.Visible = True
        End If
    End Sub

    Private Sub ShowWaitDialog()
        wd = New WaitDialog(waitType)
        ' Application.Run gives the dialog a message loop on this thread. It returns once the
        ' dialog closes, which ends the thread.
        Application.Run(wd)
    End Sub

    Private Sub CloseWaitDialog()
        ' The dialog belongs to ShowWaitDialog's thread, which may not have made its window yet, so
        ' this waits for the window and closes it on that thread.
        While wd Is Nothing OrElse Not wd.IsHandleCreated
            Thread.Sleep(10)
        End While
        ' Invoke blocks until Close has run on the dialog's thread. That ends the message loop in
        ' ShowWaitDialog.
        wd.Invoke(New MethodInvoker(AddressOf wd.Close))
    End Sub

End Module
