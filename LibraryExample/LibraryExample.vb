Imports OBVODEX.Net.Applications
Imports OBVODEX.Net.Utils

''' <summary>
''' Shows the library calls that the Emulator Manager itself does not make: a file's shell icons, a
''' cursor made from a bitmap, and a project whose product and image lists keep only their own
''' file types. Usage: LibraryExample.exe [FILE]
''' </summary>
Module LibraryExample

    <STAThread()>
    Sub Main(ByVal args() As String)
        Dim file As String = If(args.Length > 0, args(0), GetType(LibraryExample).Assembly.Location)
        Using icons As New ShellFileIcon
            Console.WriteLine("Small icon of {0}: {1}", file, icons.GetSmallIcon(file).Size)
            Console.WriteLine("Large icon of {0}: {1}", file, icons.GetLargeIcon(file).Size)
        End Using

        Using picture As New Bitmap(32, 32), form As New Form
            Using g As Graphics = Graphics.FromImage(picture)
                g.Clear(Color.Yellow)
            End Using
            Using cursor As New BitmapCursor(picture, Cursors.Arrow)
                form.Text = "BitmapCursor"
                form.Cursor = cursor.Cursor
                form.Show()
                Application.DoEvents()
                Console.WriteLine("Cursor made from a {0} bitmap and set on the form: {1}", picture.Size, form.Cursor Is cursor.Cursor)
            End Using
        End Using

        Using project As New EmulatorManagerProject
            project.ProductPaths.AddRange(New String() {"first.dvtiprod", "SECOND.DvtiProd", "camera.dvtisys", "notes.txt"})
            project.ImagePaths.AddRange(New String() {"a.bmp", "b.JPG", "c.jpeg", "d.tif", "e.png", "f.gif", "g.dvtzip"})
            project.ImagePaths.Insert(0, "first.TIFF")
            Console.WriteLine("Products kept: " & String.Join(", ", project.ProductPaths.Cast(Of String)()))
            Console.WriteLine("Images kept: " & String.Join(", ", project.ImagePaths.Cast(Of String)()))
        End Using
    End Sub

End Module
