''' <summary>
''' Represents an item in the DirectoryListView Control
''' </summary>
Public Class DirectoryListViewItem
    Inherits Windows.Forms.ListViewItem

#Region " DirectoryListViewItem - Enumerations "
    ''' <summary>
    ''' The explicit values matter because an item whose ItemType was never set reads back as 0,
    ''' which is File.
    ''' </summary>
    Public Enum FSOType As Integer
        File = 0
        Folder = 1
        Drive = 2
    End Enum

#End Region
#Region " DirectoryListViewItem - Members & Properties "
    Private _fullPath As String
    ''' <summary>
    ''' Held as Object, so it starts as Nothing. The ItemType getter converts Nothing to the
    ''' enum's default, 0 (File).
    ''' </summary>
    Private _itemType As Object

#End Region

#Region " DirectoryListViewItem - Overloaded Constructors "
    Public Sub New()
        Me.New(String.Empty)
    End Sub

    Public Sub New(ByVal Text As String)
        ' Image index 0 means items built without one show the first image of the owning
        ' list's image list.
        Me.New(Text, 0)
    End Sub

    Public Sub New(ByVal Text As String, ByVal imageIndex As Integer)
        MyBase.New(Text, imageIndex)
        ' Starts empty rather than Nothing. The setter stores whatever it is given, including
        ' Nothing.
        _fullPath = String.Empty
    End Sub

#End Region

#Region " DirectoryListViewItem - Members & Properties "

    ''' <summary>
    ''' Gets or Sets the Full Path of the Item
    ''' </summary>
    ''' <value>String representing the full path of the Item</value>
    ''' <returns>String representing the full path of the Item</returns>
    ''' <remarks>String representing the full path of the Item</remarks>
    Public Property FullPath() As String
        Get
            Return _fullPath
        End Get
        Set(ByVal Value As String)
            _fullPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the Type of the Item
    ''' </summary>
    ''' <value>
    ''' Must be one of the Values present in <see cref="DirectoryListViewItem.FSOType" langword="FSOType"></see>
    '''	</value>
    ''' <returns>
    ''' One of the Values present in <see cref="DirectoryListViewItem.FSOType" langword="FSOType"></see>
    ''' </returns>
    Public Property ItemType() As FSOType
        Get
            Return CType(_itemType, FSOType)
        End Get
        Set(ByVal Value As FSOType)
            ' Not range-checked, so an integer cast to FSOType outside 0 to 2 is stored and
            ' returned as is.
            _itemType = Value
        End Set
    End Property
#End Region

End Class
