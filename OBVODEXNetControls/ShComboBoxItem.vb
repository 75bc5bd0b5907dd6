''' <summary>
''' An entry of ShComboBox: its text, the index of its icon in the shared system image list (-1 for
''' none) and how far from the left edge the entry is drawn.
''' </summary>
Public Class ShComboBoxItem

    Private ReadOnly _text As String
    Private ReadOnly _imageIndex As Integer
    Private ReadOnly _offset As Integer

    Public Sub New()
        Me.New(String.Empty, -1)
    End Sub

    Public Sub New(ByVal text As String, ByVal imageIndex As Integer)
        _text = text
        _imageIndex = imageIndex
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    Public ReadOnly Property ImageIndex() As Integer
        Get
            Return _imageIndex
        End Get
    End Property

    ''' <summary>
    ''' Indent in pixels from the left of the entry's bounds.
    ''' </summary>
    Public ReadOnly Property Offset() As Integer
        Get
            Return _offset
        End Get
    End Property

    ''' <summary>
    ''' ShComboBox draws this text when the icon cannot be drawn.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _text
    End Function

End Class
