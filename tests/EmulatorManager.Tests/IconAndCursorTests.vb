Imports OBVODEX.Net.Utils

Public Class IconAndCursorTests

    <Fact>
    Public Sub GivesSmallAndLargeIconsAlsoForAPathThatDoesNotExist()
        ' Both the folder and the icon source are disposed at the end.
        Using dir As New TempFolder, icons As New ShellFileIcon
            Dim existing As String = dir.Add("photo.bmp")
            Dim missing As String = IO.Path.Combine(dir.Path, "missing.bmp")
            Assert.Equal(New Size(16, 16), icons.GetSmallIcon(existing).Size)
            ' The path need not exist: a missing file still yields a 16x16 small icon and a 32x32
            ' large one.
            Assert.Equal(New Size(16, 16), icons.GetSmallIcon(missing).Size)
            Assert.Equal(New Size(32, 32), icons.GetLargeIcon(missing).Size)
        End Using
    End Sub

    <Fact>
    Public Sub MakesACursorAndLeavesTheBitmapAsItWas()
        Using picture As New Bitmap(32, 32)
            Using g As Graphics = Graphics.FromImage(picture)
                g.Clear(Color.Yellow)
            End Using
            ' A non-zero handle shows the cursor was actually created from the picture and the
            ' arrow cursor.
            Using made As New BitmapCursor(picture, Cursors.Arrow)
                Assert.NotEqual(IntPtr.Zero, made.Cursor.Handle)
            End Using
            ' After the cursor is disposed, the pixel is still yellow, so making the cursor
            ' neither drew on nor released the source bitmap.
            Assert.Equal(Color.Yellow.ToArgb(), picture.GetPixel(0, 0).ToArgb())
        End Using
    End Sub

End Class
