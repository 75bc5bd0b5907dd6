' Stand-in for the COM Scripting runtime (scrrun.dll), which Mono does not have. It holds only the
' members that DirectoryListView calls and does their work with System.IO.
Imports System.IO

Public Interface FileSystemObject
    ReadOnly Property Drives() As Drive()
    Function GetFile(ByVal filePath As String) As File
    Function GetFolder(ByVal folderPath As String) As Folder
End Interface

Public Class FileSystemObjectClass
    Implements FileSystemObject

    Public ReadOnly Property Drives() As Drive() Implements FileSystemObject.Drives
        Get
            Return Array.ConvertAll(DriveInfo.GetDrives(), Function(info) New Drive(info))
        End Get
    End Property

    ''' <summary>
    ''' Throws FileNotFoundException for a missing file, as the COM object raises an error.
    ''' </summary>
    Public Function GetFile(ByVal filePath As String) As File Implements FileSystemObject.GetFile
        If Not IO.File.Exists(filePath) Then Throw New FileNotFoundException("File not found", filePath)
        Return New File(filePath)
    End Function

    Public Function GetFolder(ByVal folderPath As String) As Folder Implements FileSystemObject.GetFolder
        If Not Directory.Exists(folderPath) Then Throw New DirectoryNotFoundException("Path not found: " & folderPath)
        Return New Folder(folderPath)
    End Function
End Class

Public Class Drive
    Private ReadOnly info As DriveInfo

    Friend Sub New(ByVal info As DriveInfo)
        Me.info = info
    End Sub

    ''' <summary>
    ''' The root without its trailing separator, as Windows gives "C:" for "C:\".
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            Return info.RootDirectory.FullName.TrimEnd(IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    Public ReadOnly Property DriveType() As DriveType
        Get
            Return info.DriveType
        End Get
    End Property

    Public ReadOnly Property IsReady() As Boolean
        Get
            Return info.IsReady
        End Get
    End Property

    ''' <summary>
    ''' The share of a network drive; empty for a local one, as on Windows.
    ''' </summary>
    Public ReadOnly Property ShareName() As String
        Get
            Return If(info.DriveType = IO.DriveType.Network, info.Name, String.Empty)
        End Get
    End Property

    Public ReadOnly Property VolumeName() As String
        Get
            Return info.VolumeLabel
        End Get
    End Property

    Public ReadOnly Property TotalSize() As Double
        Get
            Return info.TotalSize
        End Get
    End Property

    Public ReadOnly Property FreeSpace() As Double
        Get
            Return info.TotalFreeSpace
        End Get
    End Property

    Public ReadOnly Property AvailableSpace() As Double
        Get
            Return info.AvailableFreeSpace
        End Get
    End Property
End Class

''' <summary>
''' Setting Name renames the file in its folder.
''' </summary>
Public Class File
    Private filePath As String

    Friend Sub New(ByVal filePath As String)
        Me.filePath = filePath
    End Sub

    Public Property Name() As String
        Get
            Return Path.GetFileName(filePath)
        End Get
        Set(ByVal value As String)
            Dim target As String = Path.Combine(Path.GetDirectoryName(filePath), value)
            IO.File.Move(filePath, target)
            filePath = target
        End Set
    End Property
End Class

''' <summary>
''' Setting Name renames the folder in its parent.
''' </summary>
Public Class Folder
    Private folderPath As String

    Friend Sub New(ByVal folderPath As String)
        Me.folderPath = folderPath
    End Sub

    Public Property Name() As String
        Get
            Return Path.GetFileName(folderPath)
        End Get
        Set(ByVal value As String)
            Dim target As String = Path.Combine(Path.GetDirectoryName(folderPath), value)
            Directory.Move(folderPath, target)
            folderPath = target
        End Set
    End Property
End Class
