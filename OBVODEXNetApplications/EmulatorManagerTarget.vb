' Works out, from the path of a main executable, where its companion emulator executable and flash
' files are. It also carries per-target state that other code in the assembly fills in. The
' constructor looks up the executable's folder name in an embedded string resource to get two
' relative paths and a camera type prefix. If the resource has no entry for that name, it falls
' back to a naming convention. It then reads file version info for both executables. Existence and
' validity are rechecked on disk each time those properties are read.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Diagnostics.FileVersionInfo

Public Class EmulatorManagerTarget
    Private _intellectPath As String
    Private _intellectExists As Boolean
    Private _emulatorPath As String
    Private _emulatorExists As Boolean
    Private _flashPath As String
    Private _validTarget As Boolean
    Private _msg As String

    Private _intellectVersionInfo As System.Diagnostics.FileVersionInfo
    Private _emulatorVersionInfo As System.Diagnostics.FileVersionInfo

    Private _pidInt As Integer
    Private _pidEm As Integer

    Private _hwndInt As IntPtr
    Private _hwndEm As IntPtr
    Private _portEm As Integer

    ''' <summary>
    ''' These fields hold the three semicolon-separated parts of the resource entry. They are left
    ''' Nothing when the fallback naming is used.
    ''' </summary>
    Private emuRelPath, flashRelPath, camTypePrefix As String

    'Properties
    Public ReadOnly Property IntellectPath() As String
        Get
            Return Me._intellectPath
        End Get
    End Property

    ''' <summary>
    ''' Checked against the disk on every read rather than cached, so it reflects files added or
    ''' removed after construction.
    ''' </summary>
    Public ReadOnly Property IntellectExists() As Boolean
        Get
            Return File.Exists(Me._intellectPath)
        End Get
    End Property

    Public ReadOnly Property IntellectVersionInfo() As FileVersionInfo
        Get
            Return Me._intellectVersionInfo
        End Get
    End Property

    ''' <summary>
    ''' Friend, so other code in the assembly can record a process id here; zero means none has been
    ''' recorded.
    ''' </summary>
    Friend Property pidInt() As Integer
        Get
            Return Me._pidInt
        End Get
        Set(ByVal Value As Integer)
            Me._pidInt = Value
        End Set
    End Property

    Friend Property hwndInt() As IntPtr
        Get
            Return Me._hwndInt
        End Get
        Set(ByVal Value As IntPtr)
            Me._hwndInt = Value
        End Set
    End Property

    Public ReadOnly Property EmulatorPath() As String
        Get
            Return Me._emulatorPath
        End Get
    End Property

    Public ReadOnly Property EmulatorExists() As Boolean
        Get
            Return File.Exists(Me._emulatorPath)
        End Get
    End Property

    Public ReadOnly Property EmulatorVersionInfo() As FileVersionInfo
        Get
            Return Me._emulatorVersionInfo
        End Get
    End Property

    Friend Property pidEm() As Integer
        Get
            Return Me._pidEm
        End Get
        Set(ByVal Value As Integer)
            Me._pidEm = Value
        End Set
    End Property

    Friend Property hwndEm() As IntPtr
        Get
            Return Me._hwndEm
        End Get
        Set(ByVal Value As IntPtr)
            Me._hwndEm = Value
        End Set
    End Property

    Friend Property portEm() As Integer
        Get
            Return Me._portEm
        End Get
        Set(ByVal Value As Integer)
            Me._portEm = Value
        End Set
    End Property

    Public ReadOnly Property FlashPath() As String
        Get
            Return Me._flashPath
        End Get
    End Property

    ''' <summary>
    ''' Recomputed on every read from both existence checks; it is True only when both files exist.
    ''' </summary>
    Public ReadOnly Property Valid() As Boolean
        Get
            Return Me.CheckTargetValid()
        End Get
    End Property

    Public ReadOnly Property CameraTypePrefix() As String
        Get
            Return camTypePrefix
        End Get
    End Property


    'Constructor
    Public Sub New(ByVal IntellectExePath As String)
        Me._intellectPath = IntellectExePath

        'Determine emulator path based on intellect path
        Dim folderName As String = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(IntellectExePath))
        ' The lookup key is the name of the folder holding the executable: "C:\Apps\V5\Main.exe"
        ' gives "V5". The table is read from the assembly that called this constructor, and keys
        ' match case-insensitively.
        Dim callingAssembly As Assembly = System.Reflection.Assembly.GetCallingAssembly()
        Dim rm As New System.Resources.ResourceManager("OBVODEX.Net.Applications.TargetStrings", callingAssembly)
        rm.IgnoreCase = True
        Dim emString As String = rm.GetString(folderName)
        If Not emString Is Nothing Then
            ' The entry needs at least three ';'-separated fields: emulator path, flash path and
            ' prefix, with both paths relative to the executable's folder. For example,
            ' "Emu\E.exe;Flash\F;AB" gives an emulator at "C:\Apps\V5\Emu\E.exe". An entry with
            ' fewer fields throws IndexOutOfRangeException.
            Dim fields() As String = emString.Split(CChar(";"))
            emuRelPath = fields(0)
            flashRelPath = fields(1)
            camTypePrefix = fields(2)
            Me._emulatorPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(IntellectExePath), emuRelPath)
            Me._flashPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(IntellectExePath), flashRelPath)
        Else
            ' With no entry, a notice is shown and the paths are guessed from a naming convention.
            ' Construction still completes, and Valid then depends on whether the guessed files
            ' exist.
            System.Windows.Forms.MessageBox.Show("Although this version of Intellect is valid, support for this version" & ControlChars.CrLf & _
            "may not yet have been added to the Emulator Manager.  Please contact" & ControlChars.CrLf & _
            "Cognex about this.", "Version not supported", MessageBoxButtons.OK, MessageBoxIcon.Information, _
            MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            ' The program's extension gives way to "Emulator.exe" in the same folder.
            ' "C:\B\App.exe" becomes "C:\B\AppEmulator.exe".
            Me._emulatorPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Me._intellectPath), System.IO.Path.GetFileNameWithoutExtension(Me._intellectPath) + "Emulator.exe")
            ' The flash path is a name prefix, not a file: the emulator's name without its
            ' extension plus "-", for example "C:\B\AppEmulator-".
            Me._flashPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Me._emulatorPath), System.IO.Path.GetFileNameWithoutExtension(Me._emulatorPath) + "-")
            Dim FlashDir As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Me._intellectPath), "Emulator Flash Files")
            ' If the flash subfolder exists, the prefix moves into it with "Legend" appended,
            ' giving "C:\B\Emulator Flash Files\AppEmulator-Legend".
            If System.IO.Directory.Exists(FlashDir) Then
                Dim appname As String = System.IO.Path.GetFileName(Me._flashPath)
                Me._flashPath = System.IO.Path.Combine(FlashDir, appname) + "Legend"
            End If
        End If

        'Set the version info
        Me.SetFileVersionInfo()

        ' Handles, process ids and the port start at zero, meaning nothing has been recorded yet;
        ' only the Friend setters change them.
        Me._hwndInt = IntPtr.Zero
        Me._hwndEm = IntPtr.Zero
        Me._pidEm = 0
        Me._pidInt = 0
        Me._portEm = 0
    End Sub

    Private Function CheckTargetValid() As Boolean
        Return (Me.EmulatorExists And Me.IntellectExists)
    End Function

    ''' <summary>
    ''' Reads both files separately, so a failure on one does not skip the other. Each exception
    ''' message is appended to _msg with a line break, and the matching version info stays Nothing,
    ''' for example when the emulator file is missing.
    ''' </summary>
    Private Sub SetFileVersionInfo()
        Try
            Me._intellectVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Me._intellectPath)
        Catch ex As Exception
            Me._msg += ex.Message + ControlChars.CrLf
        End Try
        Try
            Me._emulatorVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(Me._emulatorPath)
        Catch ex As Exception
            Me._msg += ex.Message + ControlChars.CrLf
        End Try
    End Sub
End Class
