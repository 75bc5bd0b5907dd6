Imports System.IO
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip

' A thin layer over SharpZipLib: the names the program uses, with SharpZipLib doing the work.

Namespace ObvodexZip.Core

    Public Delegate Sub ProcessFileDelegate(ByVal sender As Object, ByVal e As ScanEventArgs)

    ''' <summary>
    ''' Name is the entry's name relative to the archive's root, with "/" separators.
    ''' </summary>
    Public Class ScanEventArgs
        Inherits EventArgs

        Private ReadOnly _name As String

        Public Sub New(ByVal name As String)
            _name = name
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return _name
            End Get
        End Property
    End Class

End Namespace

Namespace ObvodexZip.Zip

    Public Class FastZipEvents
        ''' <summary>
        ''' Called for each entry as it is extracted.
        ''' </summary>
        Public ProcessFile As ObvodexZip.Core.ProcessFileDelegate
    End Class

    ''' <summary>
    ''' Packs into, appends to and extracts from one archive. Entry names are relative to
    ''' RelativePath, so a folder packed with its parent as RelativePath keeps its own name as the
    ''' first part of every entry. A Nothing filter takes everything.
    ''' </summary>
    Public Class FastZip

        ''' <summary>
        ''' In the order of SharpZipLib's FastZip.Overwrite, to which it converts.
        ''' </summary>
        Public Enum Overwrite
            Prompt
            Never
            Always
        End Enum

        Public Delegate Function ConfirmOverwriteDelegate(ByVal fileName As String) As Boolean

        Private ReadOnly archive As String
        Private ReadOnly events As FastZipEvents
        Private _relativePath As String

        Public Sub New(ByVal archive As String)
            Me.New(archive, Nothing)
        End Sub

        Public Sub New(ByVal archive As String, ByVal events As FastZipEvents)
            Me.archive = archive
            Me.events = events
        End Sub

        Public Property RelativePath() As String
            Get
                Return _relativePath
            End Get
            Set(ByVal Value As String)
                _relativePath = Value
            End Set
        End Property

        ''' <summary>
        ''' Replaces whatever file is at the archive path with an archive holding this one file.
        ''' </summary>
        Public Sub CreateZip(ByVal file As String, ByVal fileFilter As String)
            Add(ZipFile.Create(archive), FilterFile(file, fileFilter))
        End Sub

        Public Sub CreateZip(ByVal folder As String, ByVal recurse As Boolean, ByVal fileFilter As String, ByVal dirFilter As String)
            Add(ZipFile.Create(archive), ScanFolder(folder, recurse, fileFilter, dirFilter))
        End Sub

        Public Sub AppendFile(ByVal file As String, ByVal fileFilter As String)
            Add(New ZipFile(archive), FilterFile(file, fileFilter))
        End Sub

        Public Sub AppendDirectory(ByVal folder As String, ByVal recurse As Boolean, ByVal fileFilter As String, ByVal dirFilter As String)
            Add(New ZipFile(archive), ScanFolder(folder, recurse, fileFilter, dirFilter))
        End Sub

        ''' <summary>
        ''' Extracts every entry, replacing files that already exist.
        ''' </summary>
        Public Sub ExtractZip(ByVal folder As String, ByVal fileFilter As String)
            ExtractZip(folder, Overwrite.Always, Nothing, fileFilter, Nothing)
        End Sub

        ''' <summary>
        ''' With Prompt, confirm is asked about each file that already exists and the file is kept
        ''' unless it returns True.
        ''' </summary>
        Public Sub ExtractZip(ByVal folder As String, ByVal overwrite As Overwrite, ByVal confirm As ConfirmOverwriteDelegate, ByVal fileFilter As String, ByVal dirFilter As String)
            Dim zipEvents As New ICSharpCode.SharpZipLib.Zip.FastZipEvents
            If events IsNot Nothing AndAlso events.ProcessFile IsNot Nothing Then
                zipEvents.ProcessFile = Sub(sender, e) events.ProcessFile(Me, New ObvodexZip.Core.ScanEventArgs(e.Name))
            End If
            Dim confirmOverwrite As ICSharpCode.SharpZipLib.Zip.FastZip.ConfirmOverwriteDelegate = Nothing
            If confirm IsNot Nothing Then confirmOverwrite = AddressOf confirm.Invoke
            Dim zip As New ICSharpCode.SharpZipLib.Zip.FastZip(zipEvents)
            zip.ExtractZip(archive, folder, CType(overwrite, ICSharpCode.SharpZipLib.Zip.FastZip.Overwrite), confirmOverwrite, fileFilter, dirFilter, False, False)
        End Sub

        Private Sub Add(ByVal zip As ZipFile, ByVal files As IEnumerable(Of String))
            Using zip
                zip.NameTransform = New ZipNameTransform(_relativePath)
                zip.BeginUpdate()
                For Each file As String In files
                    zip.Add(file)
                Next
                zip.CommitUpdate()
            End Using
        End Sub

        Private Shared Function FilterFile(ByVal file As String, ByVal fileFilter As String) As String()
            If New PathFilter(fileFilter).IsMatch(file) Then Return New String() {file}
            Return New String() {}
        End Function

        Private Shared Function ScanFolder(ByVal folder As String, ByVal recurse As Boolean, ByVal fileFilter As String, ByVal dirFilter As String) As List(Of String)
            Dim files As New List(Of String)
            Dim scanner As New FileSystemScanner(fileFilter, dirFilter)
            scanner.ProcessFile = Sub(sender, e) files.Add(e.Name)
            scanner.Scan(folder, recurse)
            Return files
        End Function

    End Class

End Namespace
