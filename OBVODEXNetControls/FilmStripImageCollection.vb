''' <summary>
''' An ArrayList of FilmStripImage that tells an optional parent FilmStrip, with the affected index,
''' after each Add, Clear or RemoveAt. Insertion and range methods throw NotSupportedException, so
''' the typed methods add items only at the end. RemoveAt also disposes the removed image after
''' notifying the parent, while Clear does not dispose anything.
''' </summary>
<ComponentModel.ToolboxItem(False)> _
Public Class FilmStripImageCollection
    Inherits ArrayList

#Region "Properties"

    Private initialized As Boolean

    Private _parent As FilmStrip
    Property Parent() As FilmStrip
        Get
            Return Me._parent
        End Get
        Set(ByVal Value As FilmStrip)
            Me._parent = Value
        End Set
    End Property

    ''' <summary>
    ''' The typed indexer casts each element, so any non-FilmStripImage placed in the list through
    ''' the base ArrayList would raise InvalidCastException here.
    ''' </summary>
    Default ReadOnly Property Item(ByVal index As Int32) As FilmStripImage
        Get
            Return CType(MyBase.Item(index), FilmStripImage)
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New()
        Me._parent = Nothing
    End Sub

    Public Sub New(ByVal parent As FilmStrip)
        Me._parent = parent
    End Sub


    Public Sub New(ByVal capacity As Integer)
        Me.New(Nothing, capacity)
    End Sub

    Public Sub New(ByVal parent As FilmStrip, ByVal capacity As Integer)
        MyBase.New(capacity)
        Me._parent = parent
    End Sub

    Public Sub New(ByVal filmStripImages As FilmStripImageCollection)
        Me.New(Nothing, filmStripImages)
    End Sub

    Public Sub New(ByVal parent As FilmStrip, ByVal filmStripImages As FilmStripImageCollection)
        ' Copies the other collection's items without notifying any parent.
        MyBase.New(CType(filmStripImages, ICollection))
        Me._parent = parent
    End Sub

#End Region

#Region "Implementation"

    Public Overloads Function Add(ByVal filmStripImage As FilmStripImage) As Integer
        ' The parent is notified only after the image is in the list, with the index at which it
        ' was appended.
        Dim index As Int32 = MyBase.Add(filmStripImage)
        If Not Me._parent Is Nothing Then
            Me._parent.OnAddImage(index)
        End If
        Return index
    End Function

    Public Sub AddRange(ByVal filmStripImages As FilmStripImageCollection)
        Throw New NotSupportedException
    End Sub

    Public Overloads Sub Clear()
        MyBase.Clear()
        If Not Me._parent Is Nothing Then
            Me._parent.OnClearImages()
        End If
    End Sub

    Public Function Contains(ByVal filmStripImage As FilmStripImage) As Boolean
        Return MyBase.Contains(CType(filmStripImage, Object))
    End Function

    Public Function IndexOf(ByVal filmStripImage As FilmStripImage) As Integer
        Return MyBase.IndexOf(CType(filmStripImage, Object))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal filmStripImage As FilmStripImage)
        Throw New NotSupportedException
    End Sub

    Public Sub InsertRange(ByVal index As Integer, ByVal filmStripImages As FilmStripImageCollection)
        Throw New NotSupportedException
    End Sub

    Public Sub Remove(ByVal filmStripImage As FilmStripImage)
        ' An image not in the list yields -1, and RemoveAt then throws ArgumentOutOfRangeException
        ' when it reads that index.
        Dim index As Integer = IndexOf(filmStripImage)
        RemoveAt(index)
    End Sub

    Public Overloads Sub RemoveAt(ByVal index As Integer)
        ' The image is fetched before removal so it can be disposed once the parent has seen the
        ' index it occupied, after the later items have already shifted down by one.
        Dim filmStripImage As FilmStripImage = Me(index)
        MyBase.RemoveAt(index)
        If Not Me._parent Is Nothing Then
            Me._parent.OnRemoveImage(index)
        End If
        filmStripImage.Dispose()
    End Sub

    Public Overloads Sub RemoveRange(ByVal index As Integer, ByVal count As Integer)
        Throw New NotSupportedException
    End Sub

#End Region

End Class
