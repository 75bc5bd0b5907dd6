' Holds the settings of one emulator project: a project type, a version string, a system file
' path, product and image path lists, and an image type. The two list classes filter by file
' extension, so only matching paths reach the project's lists through their Add, AddRange and
' Insert methods. The system path setter likewise ignores any value that does not name an existing
' file with the expected extension. Dispose and Close only set a disposed flag and suppress
' finalization.
Imports System.Collections.Specialized

Public Class EmulatorManagerProject
    Implements IDisposable

#Region "Declarations"

    Private prjType As ProjectTypeEnum
    Private prjVersion As String

    Private sysPath As String
    Private prdPaths As ProductStringCollection
    Private imgPaths As ImageStringCollection

    Private imgType As ImageTypeEnum

#End Region

#Region "Constructor & Destructor"

    Public Sub New()
        Me.prdPaths = New ProductStringCollection
        Me.imgPaths = New ImageStringCollection
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The getter returns the enum's numeric value as text, such as "2", not its member name; the
    ''' setter converts text back to the enum, so it expects that same numeric form.
    ''' </summary>
    Public Property ProjectType() As String
        Get
            Return CStr(prjType)
        End Get
        Set(ByVal Value As String)
            prjType = CType(Value, ProjectTypeEnum)
        End Set
    End Property

    Public Property ProjectVersion() As String
        Get
            Return prjVersion
        End Get
        Set(ByVal Value As String)
            prjVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' A value is stored only if the file exists and its extension is exactly ".dvtisys" with
    ''' matching case; anything else is dropped silently and the previous path is kept, so the
    ''' setter gives callers no sign of whether it took effect.
    ''' </summary>
    Public Property SystemPath() As String
        Get
            Return Me.sysPath
        End Get
        Set(ByVal Value As String)
            If System.IO.File.Exists(Value) And System.IO.Path.GetExtension(Value).Equals(".dvtisys") Then
                Me.sysPath = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the whole list and keeps the caller's object by reference, so later
    ''' changes the caller makes to it show up here.
    ''' </summary>
    Public Property ProductPaths() As ProductStringCollection
        Get
            Return Me.prdPaths
        End Get
        Set(ByVal Value As ProductStringCollection)
            Me.prdPaths = Value
        End Set
    End Property

    Public Property ImagePaths() As ImageStringCollection
        Get
            Return Me.imgPaths
        End Get
        Set(ByVal Value As ImageStringCollection)
            Me.imgPaths = Value
        End Set
    End Property

    Public Property ImageType() As ImageTypeEnum
        Get
            Return imgType
        End Get
        Set(ByVal Value As ImageTypeEnum)
            imgType = Value
        End Set
    End Property

#End Region

#Region "(Exposed) Public Methods"

#Region "IDisposable Implementation"
    Private disposed As Boolean = False

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) below.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Repeated calls are harmless: once disposed is True the guarded block is skipped.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Insert code to free shared resources.
            End If
        End If
        Me.disposed = True
    End Sub
#End Region

    Public Sub Close()
        Me.Dispose()
    End Sub

#End Region

End Class

''' <summary>
''' Accepts only paths whose lowercased extension is ".dvtiprod", so "Line1.DVTIPROD" is added and
''' "Line1.txt" is silently ignored.
''' </summary>
Public Class ProductStringCollection
    Inherits StringCollection

    Private filter As New StringCollection()

    Public Sub New()
        filter.AddRange(New String() {".dvtiprod"})
    End Sub

    ''' <summary>
    ''' Hides the base Add that has the same signature. The check is case-insensitive because the
    ''' filter holds lowercase entries and the extension is lowercased before the lookup.
    ''' </summary>
    Public Overloads Sub Add(ByVal value As String)
        If filter.Contains(System.IO.Path.GetExtension(value).ToLower) Then
            MyBase.Add(value)
        End If
    End Sub

    ''' <summary>
    ''' Each element goes through the filtered Add, so a mixed array keeps only the matching paths,
    ''' in their original order.
    ''' </summary>
    Public Overloads Sub AddRange(ByVal value As String())
        For Each s As String In value
            Add(s)
        Next
    End Sub

    ''' <summary>
    ''' A rejected value leaves the list and its indices unchanged.
    ''' </summary>
    Public Overloads Sub Insert(ByVal index As Integer, ByVal value As String)
        If filter.Contains(System.IO.Path.GetExtension(value).ToLower) Then
            MyBase.Insert(index, value)
        End If
    End Sub

End Class

''' <summary>
''' Filters the same way as ProductStringCollection, but for image extensions. The match is on the
''' exact extension text, so both ".jpg" and ".jpeg" are listed; "Scan.JPEG" passes and "Scan.tif"
''' does not.
''' </summary>
Public Class ImageStringCollection
    Inherits StringCollection

    Private filter As New StringCollection()

    Public Sub New()
        filter.AddRange(New String() {".bmp", ".jpg", ".jpeg", ".png", ".tiff", ".gif"})
    End Sub

    Public Overloads Sub Add(ByVal value As String)
        If filter.Contains(System.IO.Path.GetExtension(value).ToLower) Then
            MyBase.Add(value)
        End If
    End Sub

    Public Overloads Sub AddRange(ByVal value As String())
        For Each s As String In value
            Add(s)
        Next
    End Sub

    Public Overloads Sub Insert(ByVal index As Integer, ByVal value As String)
        If filter.Contains(System.IO.Path.GetExtension(value).ToLower) Then
            MyBase.Insert(index, value)
        End If
    End Sub

End Class
