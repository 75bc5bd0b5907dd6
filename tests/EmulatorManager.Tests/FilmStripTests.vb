Imports System.Reflection
Imports OBVODEX.Net.Controls

Public Class FilmStripTests

    <Fact>
    Public Sub AClickOnAPictureReportsItsIndexAndHighlightsThatImage()
        Using strip As New FilmStrip
            ' The two pictures differ in orientation, 40x30 and 30x40.
            strip.Images.Add(New FilmStripImage(New Bitmap(40, 30)))
            strip.Images.Add(New FilmStripImage(New Bitmap(30, 40)))
            Dim first As FilmStripImage = strip.Images(0), second As FilmStripImage = strip.Images(1)
            ' The first image added starts out selected, and the other gets the non-selected
            ' colour.
            Assert.Equal(strip.SelectedHighlightColor, first.BackColor)
            Assert.Equal(strip.NonselectedHighlightColor, second.BackColor)

            Dim clicked As New List(Of Integer)
            AddHandler strip.ImageClicked, Sub(sender, e) clicked.Add(e.Index)
            Dim picture As PictureBox = second.Controls.OfType(Of PictureBox)().Single()
            ' OnClick is protected, so it is invoked by reflection to raise the picture box's
            ' Click. The strip reports this as ImageClicked with index 1.
            GetType(PictureBox).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(picture, New Object() {EventArgs.Empty})
            Assert.Equal(New Integer() {1}, clicked)
            ' The highlight moves from the first image to the second.
            Assert.Equal(strip.SelectedHighlightColor, second.BackColor)
            Assert.Equal(strip.NonselectedHighlightColor, first.BackColor)
        End Using
    End Sub

End Class
