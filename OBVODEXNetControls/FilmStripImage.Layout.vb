Partial Public Class FilmStripImage

    Public Sub New(ByVal image As Image)
        Me.New(image, image.Size)
    End Sub

    ''' <summary>
    ''' With AutoSizeImage on, fits the picture inside the panel less MaxBorderWidth on each side,
    ''' keeping its ratio, and centres it, so the panel's colour shows as a border around it.
    ''' </summary>
    Private Sub OnResizeImage()
        If Not AutoSizeImage OrElse picture.Image Is Nothing Then Return
        Dim room As New Size(Math.Max(0, Me.Width - 2 * MaxBorderWidth), Math.Max(0, Me.Height - 2 * MaxBorderWidth))
        Dim scale As Double = Math.Min(room.Width / picture.Image.Width, room.Height / picture.Image.Height)
        ImageSize = New Size(CInt(picture.Image.Width * scale), CInt(picture.Image.Height * scale))
        picture.Location = New Point(CInt((Me.Width - ImageWidth) / 2), CInt((Me.Height - ImageHeight) / 2))
    End Sub

End Class
