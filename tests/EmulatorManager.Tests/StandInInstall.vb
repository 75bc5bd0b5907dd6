Imports Microsoft.Win32

''' <summary>
''' A copy of the stand-in Intellect install in a folder named "Intellect" (the name TargetStrings
''' knows) or another, optionally with another file version or private build patched into
''' intellect.exe, or with the emulator's program standing as intellect.exe so that its
''' InternalName differs.
''' Register adds it to the Uninstall key; Dispose removes the key and the folder.
''' </summary>
Public Class StandInInstall
    Implements IDisposable

    Public Const UninstallKey As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

    Private ReadOnly root As New TempFolder
    Private registeredName As String
    Public ReadOnly Folder As String

    Public Sub New(Optional ByVal fileVersion As Version = Nothing, Optional ByVal privateBuild As String = Nothing, Optional ByVal otherProgram As Boolean = False, Optional ByVal folderName As String = "Intellect")
        Folder = IO.Path.Combine(root.Path, folderName)
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Folder)
        File.Copy(IO.Path.Combine(bin, If(otherProgram, "IntellectEmulator.exe", "intellect.exe")), IntellectPath)
        File.Copy(IO.Path.Combine(bin, "IntellectEmulator.exe"), IO.Path.Combine(Folder, "IntellectEmulator.exe"))
        Dim data As Byte() = File.ReadAllBytes(IntellectPath)
        If fileVersion IsNot Nothing Then
            Dim fixedInfo As Integer = IndexOf(data, BitConverter.GetBytes(&HFEEF04BDUI))
            BitConverter.GetBytes(fileVersion.Major << 16 Or fileVersion.Minor).CopyTo(data, fixedInfo + 8)
            BitConverter.GetBytes(fileVersion.Build << 16 Or Math.Max(fileVersion.Revision, 0)).CopyTo(data, fixedInfo + 12)
        End If
        If privateBuild IsNot Nothing Then
            Dim old As Byte() = Text.Encoding.Unicode.GetBytes("Build 12")
            Text.Encoding.Unicode.GetBytes(privateBuild.PadRight(8).Substring(0, 8)).CopyTo(data, IndexOf(data, old))
        End If
        File.WriteAllBytes(IntellectPath, data)
    End Sub

    Public ReadOnly Property IntellectPath() As String
        Get
            Return IO.Path.Combine(Folder, "intellect.exe")
        End Get
    End Property

    ''' <summary>
    ''' Registers the install under name, with an UninstallString whose first word lies in the
    ''' install's folder, as an installer does.
    ''' </summary>
    Public Sub Register(ByVal name As String)
        registeredName = name
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(UninstallKey & "\" & name)
            key.SetValue("UninstallString", IO.Path.Combine(Folder, "uninstall.exe") & " /S")
        End Using
    End Sub

    ''' <summary>
    ''' EmulatorManager's constructor scans the Uninstall key and shows a message box when it is
    ''' missing, so tests make sure that it exists.
    ''' </summary>
    Public Shared Sub EnsureUninstallKey()
        Registry.LocalMachine.CreateSubKey(UninstallKey).Close()
    End Sub

    Private Shared Function IndexOf(ByVal data As Byte(), ByVal pattern As Byte()) As Integer
        For i As Integer = 0 To data.Length - pattern.Length
            Dim j As Integer = 0
            While j < pattern.Length AndAlso data(i + j) = pattern(j)
                j += 1
            End While
            If j = pattern.Length Then Return i
        Next
        Throw New InvalidOperationException("pattern not found")
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If registeredName IsNot Nothing Then Registry.LocalMachine.DeleteSubKeyTree(UninstallKey & "\" & registeredName, False)
        root.Dispose()
    End Sub
End Class
