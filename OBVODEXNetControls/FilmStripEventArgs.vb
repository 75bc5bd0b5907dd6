''' <summary>
''' Event data carrying a film strip image index; the parameterless constructor sets the index to
''' -1.
''' </summary>
Public Class FilmStripEventArgs
    Inherits EventArgs

    Private _index As Integer
    Public ReadOnly Property Index() As Integer
        Get
            Return Me._index
        End Get
    End Property

    Public Sub New()
        Me.New(-1)
    End Sub

    Public Sub New(ByVal index As Integer)
        Me._index = index
    End Sub

End Class
