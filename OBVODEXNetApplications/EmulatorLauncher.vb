' Launches and controls an external emulator process and the program at IntellectPath, and reports
' each step through StatusUpdated using one StatusEventArgs per operation that is changed and
' raised again. A typical run deletes the old flash file, writes the emulator INI and starts the
' emulator with a Model argument, runs the IntellectPath program with -SendSystemFile against the
' loopback address, then starts that program on a reserved port after temporarily rewriting its
' INI. Emulator windows are found by listing every top-level window, keeping those of the emulator
' frame class and asking each for its port with a private window message. The hwnds, pids and
' ports lists are rebuilt together on each scan, so one index names the same window in all three.
' The close paths send a close-down message, wait on the process and offer forced termination.
' When continuing is True they also wait for the flash file whose path only the public
' DeleteFlashFile sets, so that call must come first.
Imports System
Imports System.IO
Imports System.Collections
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Runtime.InteropServices
Imports OBVODEX.Net.Utils.ObvodexZip
Imports OBVODEX.Net.Utils

Public Class EmulatorLauncher
#Region " Private Members "

    ''' <summary>
    ''' Supplies the executable paths, version info, camera prefix and portEm. StartIntellect writes
    ''' portEm, and the INI writers, SelectProduct and the exit handler read it.
    ''' </summary>
    Private _target As EmulatorManagerTarget
    ''' <summary>
    ''' Set once in the constructor by SetImageTypeString and written to the emulator INI as
    ''' "image/" plus this value.
    ''' </summary>
    Private _imageType As String
    Private _imageData As ImageSequenceData
    ''' <summary>
    ''' Sent by SelectProduct as "#PI &lt;id&gt;". The constructor sets it to "0".
    ''' </summary>
    Private _startupProductID As String

    Private _sysData As SystemData

    ''' <summary>
    ''' Stays 0 until StartIntellect runs. That method then sets the process id on success or -1 on
    ''' any failure.
    ''' </summary>
    Private _intellectPID As Integer

    ''' <summary>
    ''' When False, the close routines skip waiting for the flash file. Failure paths set it False
    ''' around CloseUnmanagedEmulator and then back to True, so cleanup after a failed step does not
    ''' wait 10 s for a file that will not appear.
    ''' </summary>
    Private continuing As Boolean = True
    ''' <summary>
    ''' Null until DeleteFlashFile() runs. File.Exists returns False for a null path, so before that
    ''' call every flash-file wait runs until its timeout and reports failure.
    ''' </summary>
    Private flashFilePath As String

    ''' <summary>
    ''' The three lists are parallel: GetActiveEmulatorProcessInfo clears them and adds to all three
    ''' together. pids holds boxed Long values and ports holds boxed Integer values, which matters
    ''' for Contains and IndexOf.
    ''' </summary>
    Private pids As ArrayList   ' Holder of the Process ID for each window
    Private hwnds As ArrayList  ' Holder of the window handle to all windows
    Private ports As ArrayList  ' Holder of the port assigned to each window
    ''' <summary>
    ''' Shared, so every launcher in the process sees the same port reservations. An entry is added
    ''' when Intellect starts against that port and removed when that Intellect process exits, on
    ''' another thread, so the list is a synchronized one.
    ''' </summary>
    Private Shared emulatorPorts As ArrayList = ArrayList.Synchronized(New ArrayList)

    ''' <summary>
    ''' Written by StartEmulator and read by CloseUnmanagedEmulator, so each launcher closes its
    ''' own emulator.
    ''' </summary>
    Private pidUnmanaged As Long

    ' Local constants
    Const WM_EMULATOR_MESSAGE As Integer = &H8200
    ' WM_EMULATOR_MESSAGE lParam possibilities
    Const EMP_SYSTEM_PORT = 0
    Const EMP_SYSTEM_TYPE = 1
    Const EMP_CLOSEDOWN = 2
    Const EMP_READY = 3

    ' SendMessageTimeout settings
    Const SMTO_ABORTIFHUNG = 2

    ' OpenProcess settings
    Const PROCESS_ALL_ACCESS = 2035711
    ''' <summary>
    ''' WaitForSingleObject returns this value when the interval ends while the process is still
    ''' running.
    ''' </summary>
    Const WAIT_TIMEOUT As Integer = &H102   ' 0x00000102

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach the Exited handlers. Each process has
    ''' EnableRaisingEvents set before Start, so those handlers fire, on a thread other than the
    ''' caller's.
    ''' </summary>
    Private WithEvents procEmulator As Process
    Private WithEvents procSendSys As Process
    Private WithEvents procIntellect As Process

    ''' <summary>
    ''' The ANSI variant writes the window's class name into the StringBuilder, up to maxCount
    ''' characters including the terminator.
    ''' </summary>
    Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hWnd As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal lpClassName As System.Text.StringBuilder, ByVal maxCount As Integer) As Integer

    ''' <summary>
    ''' Calls the callback once for each top-level window and passes y through unchanged as the
    ''' callback's lParam. That is how GetMainWindowHandles gets its list into the Shared callback.
    ''' </summary>
    Private Declare Function EnumWindows Lib "user32" (ByVal x As CallBack, ByVal y As IntPtr) As Integer

    ''' <summary>
    ''' Returns the id of the thread that created the window and writes the owning process id into
    ''' lpdwProcessID.
    ''' </summary>
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hWnd As IntPtr, ByRef lpdwProcessID As Integer) As Integer

    ''' <summary>
    ''' Returning True from this callback tells EnumWindows to keep going, and returning False stops
    ''' the enumeration.
    ''' </summary>
    Private Delegate Function CallBack(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean

    ''' <summary>
    ''' The window's reply is written to lpdwResult. With SMTO_ABORTIFHUNG the call returns at once
    ''' for a hung window, and it also returns once uTimeout milliseconds pass, leaving the result
    ''' unset.
    ''' </summary>
    Private Declare Function SendMessageTimeout Lib "user32" Alias "SendMessageTimeoutA" (ByVal hWnd As IntPtr, _
                ByVal Msg As Integer, _
                ByVal wParam As Integer, _
                ByVal lParam As Integer, _
                ByVal fuFlags As Integer, _
                ByVal uTimeout As Integer, _
                ByRef lpdwResult As Long) As IntPtr ' SendMessageTimeout

    ''' <summary>
    ''' Returns a zero handle when the process cannot be opened, for example when it has already
    ''' exited. Callers test this against Nothing.
    ''' </summary>
    Private Declare Function OpenProcess Lib "kernel32" (ByVal dwDesiredAccess As Integer, ByVal bInheritHandle As Boolean, ByVal dwProcessID As Integer) As IntPtr ' OpenProcess

    Private Declare Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As IntPtr, ByVal dwMilliseconds As Integer) As Integer 'WaitForSingleObject

    Private Declare Function TerminateProcess Lib "kernel32" (ByVal hProcess As IntPtr, ByVal uExitCode As Integer) As Boolean 'TerminateProcess

    ''' <summary>
    ''' First port handed out by GetNextAvailablePort. Ports are handed out two apart because each
    ''' reservation also uses the next port, which InitializeIntellectINI writes into
    ''' LastIPConnectionSettings.
    ''' </summary>
    Const START_PORT As Integer = 23246

#End Region 'Private Members

#Region " Events "

    Public Event SendSystemFileExited(ByVal sender As Object, ByVal e As EventArgs)
    Public Event EmulatorExited(ByVal sender As Object, ByVal e As EventArgs)
    Public Event IntellectStarted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event IntellectExited(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' RaiseEvent runs the handlers at once on the raising thread. Each operation passes the same
    ''' StatusEventArgs object again after changing its fields, so a handler that keeps the
    ''' reference sees later values.
    ''' </summary>
    Public Event StatusUpdated(ByVal sender As EmulatorLauncher, ByVal e As StatusEventArgs)

#End Region 'Events

#Region " Public Properties "

    Public Property Target() As EmulatorManagerTarget
        Get
            Return _target
        End Get
        Set(ByVal Value As EmulatorManagerTarget)
            _target = Value
        End Set
    End Property

    Public ReadOnly Property SystemData() As SystemData
        Get
            Return _sysData
        End Get
    End Property

    ' Data about the image sequence directory.  If no directory is indicated, there are no image sequence

    Public ReadOnly Property ImageSequenceData() As ImageSequenceData
        Get
            Return _imageData
        End Get
    End Property

    ' Product to show initially upon connection

    Public Property StartupProductID() As String
        Get
            Return _startupProductID
        End Get
        Set(ByVal Value As String)
            _startupProductID = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 before StartIntellect has run, and -1 after a failed start.
    ''' </summary>
    Public ReadOnly Property IntellectPID() As Integer
        Get
            Return _intellectPID
        End Get
    End Property

#End Region 'Public Properties

#Region " Constructors "

    ''' <summary>
    ''' imgData must not be Nothing, because SetImageTypeString reads its FileType right away. The
    ''' scan lists are created here so GetActiveEmulatorProcessInfo can clear them on its first use.
    ''' </summary>
    Public Sub New(ByVal target As EmulatorManagerTarget, ByVal sysData As SystemData, ByVal imgData As ImageSequenceData)
        Me.Target = target
        _sysData = sysData
        _imageData = imgData
        SetImageTypeString()

        _startupProductID = "0"

        hwnds = New ArrayList
        pids = New ArrayList
        ports = New ArrayList
    End Sub

#End Region 'Constructors

#Region " Public Methods "

    Public Function DeleteFlashFile() As Boolean
        ' "OBVODEX" and "Legend" are removed case-sensitively. Example: "OBVODEX1000" gives
        ' "1000.flash". FlashPath is concatenated directly, so it must end with a separator.
        Dim sysTypeName As String = _sysData.SystemType.Replace("OBVODEX", String.Empty)
        sysTypeName = sysTypeName.Replace("Legend", String.Empty)

        ' Stored in a field because CloseOBVODEXEmulatorFrame and CloseOBVODEXEmulatorFrames later
        ' poll for this file to appear.
        flashFilePath = _target.FlashPath & sysTypeName & ".flash"

        ' The private overload deletes the file and waits up to 5 s for it to disappear.
        Return DeleteFlashFile(flashFilePath)
    End Function

    Public Function StartEmulator() As Boolean
        ' Show status
        Dim stat As New StatusEventArgs("Initializing emulator...", -1, True, 0, 5000)
        UpdateStatus(stat)

        '-------------------------------------------------------------------
        ' Initialize the Emulator.INI file
        '-------------------------------------------------------------------

        Dim basePath As String = Path.GetDirectoryName(System.Environment.SystemDirectory) & Path.DirectorySeparatorChar
        ' The INI goes in the parent of the system directory. For example, a system directory of
        ' C:\Windows\System32 and an InternalName of X give C:\Windows\X.ini.
        Dim iniPath As String = basePath & _target.EmulatorVersionInfo.InternalName & ".ini"

        ' The Boolean result is not checked. A failed write shows a message box inside
        ' InitializeEmulatorINI, and the emulator still starts.
        InitializeEmulatorINI(iniPath)

        '-------------------------------------------------------------------
        ' Start the Emulator
        '-------------------------------------------------------------------
        procEmulator = New Process
        ' Must be set before Start for the Exited event, and so _EmulatorExited, to fire.
        procEmulator.EnableRaisingEvents = True
        procEmulator.StartInfo.FileName = _target.EmulatorPath
        'command line arguments given to emulator are camera model type like 'D1000' or 'L80x',

        Dim camModelType As String
        'strip out obvodex and legend.
        camModelType = _sysData.SystemType.Replace("OBVODEX", String.Empty)
        camModelType = camModelType.Replace("Legend", String.Empty)

        camModelType = Target.CameraTypePrefix & camModelType
        ' Example: prefix "D" and system type "OBVODEX1000" give "Model=D1000".
        procEmulator.StartInfo.Arguments = "Model=" & camModelType

        Try
            ' Reset so a later close, after an earlier failure, waits for the flash file again.
            continuing = True

            '-------------------------------------------------------------------
            ' Attempt to start the emulator
            '-------------------------------------------------------------------
            procEmulator.Start()

            '-------------------------------------------------------------------
            ' Store the process ID to the unmanaged global for access by a callback
            '-------------------------------------------------------------------

            procEmulator.WaitForInputIdle(5000)
            ' Taken only after Start and WaitForInputIdle succeed. If either throws, pidUnmanaged
            ' keeps its earlier value (0 on first use), and the cleanup in the Catch finds no
            ' window with that pid.
            pidUnmanaged = procEmulator.Id

        Catch ex As Exception
            stat._statusString = "Emulator could not be initialized."
            stat._continuing = False
            stat._timeRemaining = 0
            UpdateStatus(stat)

            ' continuing is False only during this cleanup call, so the close skips the flash-file
            ' wait. Setting it back to True keeps later closes waiting as usual.
            continuing = False
            CloseUnmanagedEmulator()
            continuing = True

            Return False
        End Try

        ' The same StatusEventArgs object is changed and raised again, so listeners see one
        ' operation end.
        stat._statusString = "Emulator initialized."
        stat._timeRemaining = 0
        stat._percentComplete = 100
        stat._continuing = True
        UpdateStatus(stat)

        Return True
    End Function

    Public Function SendSystemFile() As Boolean

        '-------------------------------------------------------------------
        ' Send the system file to the emulator
        '-------------------------------------------------------------------

        Dim stat As New StatusEventArgs("Sending system file...", -1, True, 0, 10000)
        UpdateStatus(stat)

        procSendSys = New Process
        procSendSys.EnableRaisingEvents = True

        procSendSys.StartInfo.FileName = _target.IntellectPath
        ' The file path is wrapped in quotes so a path with spaces reaches the sender as one
        ' argument.
        procSendSys.StartInfo.Arguments = "-SendSystemFile 127.0.0.1 """ & _sysData.SystemFilePath & """"

        Try
            procSendSys.Start()
        Catch ex As Exception
            continuing = False
            CloseUnmanagedEmulator()
            continuing = True

            Return False
        End Try

        ' Waits in 10 s slices and asks the user after each slice, with no upper limit. Success
        ' here means only that the sending process exited; its exit code is not read.
        Do Until procSendSys.WaitForExit(10000)
            Dim result As DialogResult
            Dim message As String = "The system file is taking an unusually long time to be sent." & vbCrLf & _
                "This can happen if the file is very large or your computer is busy." & vbCrLf & vbCrLf & _
                "If you would like to continue waiting, click 'OK'.  Otherwise, click 'Cancel'."
            ' DefaultDesktopOnly shows the box on the default desktop with no owner form.
            result = MessageBox.Show(message, "Send System File Time Out", MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)

            ' Cancel closes the emulator and returns False. The sending process itself is left as
            ' it is.
            If result = DialogResult.Cancel Then
                stat._statusString = "Sending system file canceled by user due to timeout."
                stat._percentComplete = 0
                stat._timeRemaining = 0
                stat._continuing = False
                UpdateStatus(stat)
                continuing = False
                CloseUnmanagedEmulator()
                continuing = True

                Return False
            End If
        Loop

        stat._statusString = "Send system file complete."
        stat._percentComplete = 100
        stat._timeRemaining = 0
        stat._continuing = True
        UpdateStatus(stat)


        Return True
    End Function

    Public Function CloseUnmanagedEmulator() As Boolean

        ' pidUnmanaged is a Long, so this call resolves to the pid overload, not the Integer port
        ' overload. It closes the emulator that this launcher's StartEmulator started.
        If Not CloseOBVODEXEmulatorFrame(pidUnmanaged) Then
            MsgBox("There was an error closing the OBVODEXEmulatorFrame.")
            Return False
        End If

        ' Gives the emulator 10 s to exit after its window is closed. After the warning,
        ' WaitForExit(0) checks once more without waiting. An emulator that never started has
        ' no process to wait for, and WaitForExit throws.
        Try
            If Not procEmulator.WaitForExit(10000) Then
                MessageBox.Show("The emulator may not have closed properly." & vbCrLf & vbCrLf & _
                                "Please close any emulator icons that are left in the notification area (next to clock).", _
                                "Error Closing Emulator", MessageBoxButtons.OK, MessageBoxIcon.Error, _
                                MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                If Not procEmulator.WaitForExit(0) Then
                    Return False
                End If
            End If
        Catch ex As InvalidOperationException
            Return False
        End Try

        Return True
    End Function

    Public Function StartIntellect() As Boolean
        ' The port must be chosen before InitializeIntellectINI, which writes portEm and portEm +
        ' 1 into the INI. It joins emulatorPorts only after an emulator window reports it.
        Target.portEm = GetNextAvailablePort()

        ' Show status
        Dim stat As New StatusEventArgs("Starting Intellect: " & CStr(Target.portEm), -1, True, 0, -1)
        UpdateStatus(stat)

        Dim basePath As String = Path.GetDirectoryName(System.Environment.SystemDirectory) & Path.DirectorySeparatorChar
        Dim iniPath As String = basePath & _target.IntellectVersionInfo.InternalName & ".ini"

        ' Initialize the Intellect.ini file

        Dim success As Boolean
        ' The INI is changed before the program starts so it reads the auto-start and auto-connect
        ' settings at startup. UnInitializeIntellectINI then puts back the two saved values on
        ' both the success and failure paths.
        If Not (InitializeIntellectINI(iniPath)) Then
            stat._statusString = "Intellect.ini could not be initialized."
            stat._continuing = False
            UpdateStatus(stat)

            MessageBox.Show("Intellect.ini could not be initialized", "Failure Initializing!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            Return False
        End If

        procIntellect = New Process
        procIntellect.EnableRaisingEvents = True
        procIntellect.StartInfo.FileName = _target.IntellectPath

        success = True

        Try
            ' Process.Start returns False when no new process resource is started. Only True
            ' continues to the window polling.
            If Not procIntellect.Start Then
                stat._statusString = "Intellect could not be started."
                stat._continuing = False
                UpdateStatus(stat)
                success = False
            End If

            If success Then
                ' Waits up to 5 s for the new program to go idle. The result is not checked.
                procIntellect.WaitForInputIdle(5000)

                ' Activate the emulator for use by Intellect
                GetActiveEmulatorProcessInfo()
                ' Scans the emulator windows every 500 ms for up to 10 s until one answers the
                ' port query with portEm. If the first scan already finds it, the loop does not
                ' run; otherwise it runs at most 20 times.
                Dim msWaited As Integer = 0
                While Not ports.Contains(Target.portEm) AndAlso msWaited < 10000
                    GetActiveEmulatorProcessInfo()
                    Thread.Sleep(500)
                    msWaited += 500
                End While

                If ports.Contains(Target.portEm) Then
                    ' The port is reserved only once an emulator has confirmed it.
                    ' _IntellectExited removes it when this program exits.
                    emulatorPorts.Add(Target.portEm)
                Else
                    ' No emulator reported the port in time. The method reports failure, but the
                    ' started process is not closed here.
                    success = False
                End If
            End If
        Catch ex As Exception
            stat._statusString = "Error trying to start Intellect."
            stat._continuing = False
            UpdateStatus(stat)

            success = False
        End Try

        ' Store the process ID to the unmanaged global for access by a callback
        If success Then
            ' procIntellect.Id is read only on success; on failure -1 is stored.
            _intellectPID = procIntellect.Id
        Else
            _intellectPID = -1
        End If

        ' revert ini file (no need to have intellect always set to connect and open on startup)
        UnInitializeIntellectINI(iniPath)

        If success Then
            stat._statusString = "Intellect started."
            stat._continuing = True
            UpdateStatus(stat)
        Else
            stat._statusString = "There was an error when starting Intellect."
            stat._continuing = False
            UpdateStatus(stat)
        End If

        Return success

    End Function

    Public Function CloseIntellect() As Boolean
        ' GetProcessesByName matches every process with that name, so this closes all running
        ' copies, not only the one this launcher started.
        Return CloseProcessWindow(_target.IntellectVersionInfo.InternalName)
    End Function

#End Region 'Public Methods

#Region " Private Methods "

    ''' <summary>
    ''' jpg becomes "jpeg" so the emulator INI gets "image/jpeg". Any other value uses the enum
    ''' member's name as it stands.
    ''' </summary>
    Private Sub SetImageTypeString()
        If _imageData.FileType = ImageTypeEnum.jpg Then
            _imageType = "jpeg"
        Else
            _imageType = _imageData.FileType.ToString
        End If
    End Sub

    ''' <summary>
    ''' Reads each version string as two digits major, two digits minor and four digits build, drops
    ''' leading zeros and uses "0" for a part that becomes empty. For example, "01020034" gives
    ''' "1.2.34". A string shorter than 8 characters makes Substring throw. Both full names start
    ''' with SoftwareName.
    ''' </summary>
    Private Function SetFullVersionNames(ByVal sysData As SystemData) As SystemData

        Dim major As String
        Dim minor As String
        Dim build As String
        Dim strSoftwareVersion As String
        Dim strFirmwareVersion As String

        strSoftwareVersion = sysData.SoftwareVersion
        strFirmwareVersion = sysData.FirmwareVersion

        major = (strSoftwareVersion.Substring(0, 2)).TrimStart(CChar("0"))
        minor = (strSoftwareVersion.Substring(2, 2)).TrimStart(CChar("0"))
        build = (strSoftwareVersion.Substring(4, 4)).TrimStart(CChar("0"))

        If major.Length = 0 Then major = "0"
        If minor.Length = 0 Then minor = "0"
        If build.Length = 0 Then build = "0"

        sysData.FullSoftwareVersionName = sysData.SoftwareName & " " & major & "." & minor & "." & build

        major = (strFirmwareVersion.Substring(0, 2)).TrimStart(CChar("0"))
        minor = (strFirmwareVersion.Substring(2, 2)).TrimStart(CChar("0"))
        build = (strFirmwareVersion.Substring(4, 4)).TrimStart(CChar("0"))

        If major.Length = 0 Then major = "0"
        If minor.Length = 0 Then minor = "0"
        If build.Length = 0 Then build = "0"

        sysData.FullFirmwareVersionName = sysData.SoftwareName & " " & major & "." & minor & "." & build

        Return sysData

    End Function

    ''' <summary>
    ''' A missing file counts as success without any deletion. Otherwise the file is deleted and
    ''' polled every 200 ms for up to 5000 ms, with each poll sending the time left. For example, a
    ''' file gone by the third check sends 4800, 4600 and 4400.
    ''' </summary>
    Private Function DeleteFlashFile(ByVal path As String) As Boolean
        Dim count As Integer

        Dim total As Integer = 5000

        Dim stat As New StatusEventArgs("Deleting existing flash file...", -1, True, 0, total)
        UpdateStatus(stat)

        If System.IO.File.Exists(path) Then
            Try
                System.IO.File.Delete(path)

                count = 0
                ' The non-short-circuit And evaluates both sides, which is harmless here. The loop
                ' ends as soon as the file is gone or count reaches 5000.
                While System.IO.File.Exists(path) And count < total
                    Thread.Sleep(200)
                    count += 200

                    stat._timeRemaining = total - count
                    UpdateStatus(stat)
                End While
                ' A file still there after the wait is reported as not deleted.
                If System.IO.File.Exists(path) Then Throw New IOException("The flash file is still there.")
            Catch ex As Exception
                stat._statusString = "Flash file could not be deleted."
                stat._timeRemaining = 0
                stat._continuing = False
                UpdateStatus(stat)

                MsgBox("The flash file needs to be deleted but could not be.  Be sure the current user has proper user access rights and the target application is installed to the default folder.")

                Return False
            End Try
        End If

        stat._statusString = "Flash file deleted."
        stat._percentComplete = 100
        stat._timeRemaining = 0
        UpdateStatus(stat)

        Return True

    End Function

    ''' <summary>
    ''' Each Write is evaluated before And with success, so every key is still written after an
    ''' earlier failure. The result is False if any write failed.
    ''' </summary>
    Private Function InitializeEmulatorINI(ByVal path As String) As Boolean
        Dim success As Boolean = True
        Dim ini As New IniReader(path)

        ini.Section = "Image Sequence"

        success = ini.Write("Current Number", 1) And success
        success = ini.Write("Sequence Type", 1) And success
        success = ini.Write("Directory", _imageData.Directory) And success
        success = ini.Write("First Number", 1) And success
        success = ini.Write("Last Number", 2) And success
        ' Uses the value from SetImageTypeString, for example "image/jpeg".
        success = ini.Write("FileType", "image/" & _imageType.ToString) And success
        success = ini.Write("Extension", _imageData.Extension) And success

        If Not success Then
            MsgBox("Writing IntellectEmulator.ini failed!")
        End If

        Return success
    End Function
    ''' <summary>
    ''' Hold the values read from the client INI before it is overwritten, so
    ''' UnInitializeIntellectINI can write them back. Only these two keys are put back;
    ''' AutoEmulatorClose stays 1.
    ''' </summary>
    Dim AutoStartSID As Integer
    Dim AutoConnectEnable As Integer

    ''' <summary>
    ''' The model string is built by lowercasing, removing both words and then uppercasing, so any
    ''' case is matched. For example, prefix "D" and "Legend80x" give "D80X". With portEm 23246,
    ''' LastIPConnectionSettings becomes "23246, 23247,".
    ''' </summary>
    Private Function InitializeIntellectINI(ByVal path As String)

        Dim success As Boolean = True
        Dim ini As New IniReader(path)

        ini.Section = "Settings"

        AutoStartSID = ini.ReadInteger("AutoStartSID", 1)
        AutoConnectEnable = ini.ReadInteger("AutoConnectEnable", 0)
        success = ini.Write("AutoStartSID", 1) And success
        success = ini.Write("AutoEmulatorClose", 1) And success
        success = ini.Write("AutoConnectEnable", 1) And success

        ini.Section = "General"
        Dim CamModel As String
        CamModel = Target.CameraTypePrefix & _
                  _sysData.SystemType.ToLower.Replace("obvodex", String.Empty).Replace("legend", String.Empty).ToUpper
        success = ini.Write("LastIPConnectionType", CamModel) And success
        Console.WriteLine("Intellect ini: " & CamModel)
        Dim s As String
        s = Target.portEm.ToString & ", " & (Target.portEm + 1).ToString & ","
        success = ini.Write("LastIPConnectionSettings", s) And success

        Return success

    End Function

    Private Function UnInitializeIntellectINI(ByVal path As String)

        Dim success As Boolean = True
        Dim ini As New IniReader(path)

        ini.Section = "Settings"

        success = ini.Write("AutoStartSID", AutoStartSID) And success
        success = ini.Write("AutoConnectEnable", AutoConnectEnable) And success

        Return success

    End Function

    ''' <summary>
    ''' Opens a TCP connection to the loopback address on portEm, sends the ASCII line "#PI " plus
    ''' _startupProductID, then shuts the socket down and closes it. Connect throws a
    ''' SocketException when nothing is listening on that port.
    ''' </summary>
    Private Function SelectProduct(ByVal id As Integer) As Boolean
        Dim socket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim endPoint As New IPEndPoint(IPAddress.Parse("127.0.0.1").Address, Target.portEm)

        Dim message As String = "#PI " & _startupProductID & ControlChars.CrLf

        socket.Connect(endPoint)
        socket.Send(Encoding.ASCII.GetBytes(message))
        socket.Shutdown(SocketShutdown.Both)
        socket.Close()

    End Function

    ''' <summary>
    ''' CloseMainWindow returns False when a process has no main window or the close message cannot
    ''' be posted, and then the process is killed. A process that accepts the close message is not
    ''' waited for. An error is shown and the loop goes on; the result is False if any process
    ''' failed, and True when no process matches.
    ''' </summary>
    Private Function CloseProcessWindow(ByVal name As String) As Boolean

        Dim procs() As Process
        Dim proc As Process
        Dim success As Boolean

        success = True

        procs = Process.GetProcessesByName(name)

        For Each proc In procs
            Try
                If Not proc.HasExited Then
                    If Not proc.CloseMainWindow Then
                        proc.Kill()
                    End If

                End If
                proc.Close()
            Catch ex As Exception
                success = False
                MsgBox("message: " & ex.Message.ToString & ControlChars.CrLf & _
                            "inner exception: " & If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty) & ControlChars.CrLf & _
                            "source: " & ex.Source.ToString)
            End Try
        Next

        Return success

    End Function

    ''' <summary>
    ''' Same loop as CloseProcessWindow, but kills each running match at once without offering a
    ''' close first.
    ''' </summary>
    Private Function KillProcess(ByVal name As String) As Boolean

        Dim procs() As Process
        Dim proc As Process
        Dim success As Boolean

        success = True

        procs = Process.GetProcessesByName(name)

        For Each proc In procs
            Try
                If Not proc.HasExited Then
                    proc.Kill()
                End If
                proc.Close()
            Catch ex As Exception
                success = False
                MsgBox("message: " & ex.Message.ToString & ControlChars.CrLf & _
                            "inner exception: " & If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty) & ControlChars.CrLf & _
                            "source: " & ex.Source.ToString)
            End Try
        Next

        Return success
    End Function

    ''' <summary>
    ''' Element 0 holds the owning process id and element 1 the creating thread id. The array has
    ''' three elements because VB array bounds are inclusive.
    ''' </summary>
    Private Function GetProcessID(ByVal hWnd As IntPtr) As Long()

        Dim res As Long

        Dim PID As Long = 0
        Dim dr(2) As Long

        res = GetWindowThreadProcessId(hWnd, PID)
        dr(0) = PID
        dr(1) = res

        Return dr

    End Function

    ''' <summary>
    ''' Both parameters are EMP_SYSTEM_PORT, which asks the window for its port, and the reply is
    ''' that port. A hung window or a 5 s timeout leaves returnValue at 0, so that window is listed
    ''' with port 0.
    ''' </summary>
    Private Function GetEmulatorPort(ByVal hwnd As IntPtr) As Integer

        ' If the wParam or lParam is EMP_SYSTEM_PORT, return the port number
        ' If the wParam is EMP_CLOSEDOWN, return the reference object
        Dim returnValue As Long
        SendMessageTimeout(hwnd, WM_EMULATOR_MESSAGE, EMP_SYSTEM_PORT, EMP_SYSTEM_PORT, SMTO_ABORTIFHUNG, 5000, returnValue)

        Return returnValue

    End Function

    ''' <summary>
    ''' Returns every top-level window EnumWindows reports, not only main windows. The GCHandle
    ''' turns the list into an IntPtr that can pass through native code. It is freed in Finally,
    ''' which is safe because EnumWindows makes all of its callbacks before it returns.
    ''' </summary>
    Private Function GetMainWindowHandles() As ArrayList
        Dim result As New ArrayList
        Dim pinnedResult As GCHandle

        pinnedResult = GCHandle.Alloc(result)

        Try
            EnumWindows(AddressOf AddWindowHandleToArrayList, GCHandle.ToIntPtr(pinnedResult))
        Finally
            pinnedResult.Free()
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Shared because it needs no instance state: the list comes back through lParam. Returning
    ''' True keeps the enumeration going over all windows.
    ''' </summary>
    Private Shared Function AddWindowHandleToArrayList(ByVal hwnd As IntPtr, ByVal lParam As IntPtr) As Boolean
        Dim handle As GCHandle
        handle = GCHandle.FromIntPtr(lParam)
        Dim target As ArrayList
        target = CType(handle.Target, ArrayList)
        target.Add(hwnd)
        Return True
    End Function

    ''' <summary>
    ''' Rebuilds the three parallel lists from scratch, so indexes from an earlier scan become stale
    ''' after each call. The class-name match is exact and case-sensitive. Each matching window that
    ''' does not answer can add up to 5 s.
    ''' </summary>
    Private Sub GetActiveEmulatorProcessInfo()

        ' ALWAYS clear the existing lists
        hwnds.Clear()
        pids.Clear()
        ports.Clear()

        Dim hwnd As IntPtr
        Dim windows As ArrayList = GetMainWindowHandles()
        Dim classString As New System.Text.StringBuilder(256)
        Dim port As Integer
        Dim pid As Long
        Dim data() As Long

        For Each hwnd In windows
            ' The StringBuilder is reused, and GetClassName overwrites its contents for each
            ' window.
            GetClassName(hwnd, classString, 256)
            If String.Compare(classString.ToString, "OBVODEXEmulatorFrame") = 0 Then
                data = GetProcessID(hwnd)
                pid = data(0)
                port = GetEmulatorPort(hwnd)

                hwnds.Add(hwnd)
                pids.Add(pid)
                ports.Add(port)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Closes every emulator window found in one scan, waiting up to 5 s for each process and
    ''' offering forced termination when one is still running. Unlike CloseWindow, a declined or
    ''' failed termination does not stop the loop.
    ''' </summary>
    Private Function CloseOBVODEXEmulatorFrames() As Boolean

        Dim returnValue As Long

        GetActiveEmulatorProcessInfo()

        Try
            Dim n As Integer
            For n = 0 To hwnds.Count - 1
                Dim windowHandle As IntPtr = CType(hwnds(n), IntPtr)
                Dim pid As Long = CType(pids(n), Long)
                SendMessageTimeout(windowHandle, WM_EMULATOR_MESSAGE, EMP_SYSTEM_PORT, EMP_CLOSEDOWN, SMTO_ABORTIFHUNG, 5000, returnValue)
                Dim procHandle As IntPtr = OpenProcess(PROCESS_ALL_ACCESS, False, pid)
                If procHandle <> Nothing Then
                    If WaitForSingleObject(procHandle, 5000) = WAIT_TIMEOUT Then
                        Dim answer As MsgBoxResult
                        answer = MsgBox("The emulator cannot be closed gracefully." & ControlChars.CrLf & _
                        "Would you like me to terminate it forcefully?" & ControlChars.CrLf & ControlChars.CrLf & _
                        "WARNING: Terminating a process can cause undesired results including loss of data and system instability.  The process will not be given the chance to save its state or data before it is terminated.  Are you sure you want to terminate the process?", MsgBoxStyle.YesNo, "Emulator Manager Warning")
                        If answer = MsgBoxResult.Yes Then
                            If TerminateProcess(procHandle, 0) Then
                            Else
                                MsgBox("The process could not be terminated." & ControlChars.CrLf & "Please close it manually.")
                            End If
                        Else
                            MsgBox("Please end this process manually from the Windows Task Manager." & vbCrLf & vbCrLf & _
                            "Goodbye, and goodluck.")
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            MsgBox("There was an error closing the OBVODEXEmulatorFrame.")
            Return False
        End Try

        ' Polls in 200 ms steps and gives up once the total passes 10000 ms, which happens after
        ' 51 sleeps (10200 ms).
        If continuing Then
            ' Assure the file was created properly
            Dim time As Integer = 0
            While Not System.IO.File.Exists(flashFilePath)
                Thread.Sleep(200)
                time += 200
                If time > 10000 Then
                    Return False
                End If
            End While
        End If

        Return True
    End Function

    ''' <summary>
    ''' Does nothing and returns True when no window reports this port. The result of CloseWindow is
    ''' ignored here; only an exception counts as a failure.
    ''' </summary>
    Private Function CloseOBVODEXEmulatorFrame(ByVal Port As Integer) As Boolean
        GetActiveEmulatorProcessInfo()

        If ports.Contains(Port) Then
            Dim index As Integer = ports.IndexOf(Port)
            Dim pid As Long = CType(pids(index), Long)
            Dim windowHandle As IntPtr = CType(hwnds(index), IntPtr)
            Try
                CloseWindow(windowHandle, pid)
            Catch ex As Exception
                MsgBox("There was an error closing the OBVODEXEmulatorFrame.")
                Return False
            End Try

            If continuing Then
                ' Assure the file was created properly
                Dim time As Integer = 0
                While Not System.IO.File.Exists(flashFilePath)
                    Thread.Sleep(200)
                    time += 200
                    If time > 10000 Then
                        Return False
                    End If
                End While
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' The pids list holds boxed Long values and ArrayList.Contains compares with Equals, so the
    ''' pid must be passed as a Long to match. No match returns True without closing anything.
    ''' </summary>
    Private Function CloseOBVODEXEmulatorFrame(ByVal pid As Long) As Boolean
        GetActiveEmulatorProcessInfo()

        If pids.Contains(pid) Then
            Dim index As Integer = pids.IndexOf(pid)
            Dim windowHandle As IntPtr = CType(hwnds(index), IntPtr)
            Try
                If Not CloseWindow(windowHandle, pid) Then
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

            If continuing Then
                ' Assure the file was created properly
                Dim time As Integer = 0
                While Not System.IO.File.Exists(flashFilePath)
                    Thread.Sleep(200)
                    time += 200
                    If time > 10000 Then
                        Return False
                    End If
                End While
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Unlike the other overloads, this one waits for the flash file whatever the value of
    ''' continuing.
    ''' </summary>
    Private Function CloseOBVODEXEmulatorFrame(ByVal hwnd As IntPtr) As Boolean
        GetActiveEmulatorProcessInfo()

        If hwnds.Contains(hwnd) Then
            Dim index As Integer = hwnds.IndexOf(hwnd)
            Dim pid As Long = CType(pids(index), Long)

            Try
                CloseWindow(hwnd, pid)
            Catch ex As Exception
                MsgBox("There was an error closing the OBVODEXEmulatorFrame.")
                Return False
            End Try

            ' Assure the file was created properly
            Dim myTime As Integer = 0
            While Not System.IO.File.Exists(flashFilePath)
                Thread.Sleep(200)
                myTime += 200
                If myTime > 10000 Then
                    Return False
                End If
            End While
        End If

        Return True

    End Function

    ''' <summary>
    ''' Sends the close-down request, then waits up to 5 s on the process handle. Returns False if
    ''' the user declines forced termination, if TerminateProcess fails, or on an exception. Returns
    ''' True when the process handle cannot be opened.
    ''' </summary>
    Private Function CloseWindow(ByVal hwnd As IntPtr, ByVal pid As Long) As Boolean

        Dim returnValue As Long

        Try
            SendMessageTimeout(hwnd, WM_EMULATOR_MESSAGE, EMP_SYSTEM_PORT, EMP_CLOSEDOWN, SMTO_ABORTIFHUNG, 5000, returnValue)
            Dim procHandle As IntPtr = OpenProcess(PROCESS_ALL_ACCESS, False, pid)

            If procHandle <> Nothing Then
                If WaitForSingleObject(procHandle, 5000) = WAIT_TIMEOUT Then

                    Dim answer As MsgBoxResult
                    answer = MsgBox("The emulator cannot be closed gracefully." & ControlChars.CrLf & _
                     "Would you like me to terminate it forcefully?" & ControlChars.CrLf & ControlChars.CrLf & _
                     "WARNING: Terminating a process can cause undesired results including loss of data and system instability.  The process will not be given the chance to save its state or data before it is terminated.  Are you sure you want to terminate the process?", MsgBoxStyle.YesNo, "Emulator Manager Warning")

                    If answer = MsgBoxResult.Yes Then
                        If TerminateProcess(procHandle, 0) Then
                        Else
                            MsgBox("The process could not be terminated." & vbCrLf & "Please close it manually.")
                            Return False
                        End If
                    Else
                        MsgBox("Please end this process manually from the Windows Task Manager." & vbCrLf & vbCrLf & _
                                    "Goodbye, and goodluck.")
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Tries START_PORT and then each port two higher, up to START_PORT plus twice the reservation
    ''' count, and returns the first one not reserved. For example, with 23246 and 23250 reserved
    ''' the last candidate is 23250, and 23248 is returned. If every candidate is taken it falls
    ''' back to START_PORT.
    ''' </summary>
    Private Function GetNextAvailablePort() As Integer
        Dim port As Integer = START_PORT

        Dim end_port As Integer = port + (emulatorPorts.Count * 2)

        Dim i As Integer
        For i = port To end_port Step 2
            If Not emulatorPorts.Contains(i) Then
                Return i
            End If
        Next

        Return port

    End Function

    Private Sub _IntellectStarted(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent IntellectStarted(sender, e)
    End Sub

    ' For when the Intellect process exits
    Private Sub _IntellectExited(ByVal sender As Object, ByVal e As EventArgs) Handles procIntellect.Exited
        RaiseEvent IntellectExited(sender, e)

        emulatorPorts.Remove(Target.portEm)
    End Sub

    ' For when the Emulator process exits
    Private Sub _EmulatorExited(ByVal sender As Object, ByVal e As EventArgs) Handles procEmulator.Exited
        RaiseEvent EmulatorExited(sender, e)
    End Sub

    Private Sub _SendSystemFileExited(ByVal sender As Object, ByVal e As EventArgs) Handles procSendSys.Exited
        RaiseEvent SendSystemFileExited(sender, e)
    End Sub

    ''' <summary>
    ''' Every progress report passes through here. Because handlers run on the thread that calls
    ''' this, a slow handler also slows the polling loops that call it.
    ''' </summary>
    Private Sub UpdateStatus(ByVal e As StatusEventArgs)
        RaiseEvent StatusUpdated(Me, e)
    End Sub

#End Region 'Private Methods

End Class
