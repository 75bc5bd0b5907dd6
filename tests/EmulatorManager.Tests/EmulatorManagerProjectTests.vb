Imports OBVODEX.Net.Applications

Public Class EmulatorManagerProjectTests

    <Fact>
    Public Sub ListsKeepOnlyTheirOwnFileTypesInAnyCase()
        Using project As New EmulatorManagerProject
            ' ProductPaths keeps only names ending in .dvtiprod, in any case. Other names are
            ' dropped without error whether they come through AddRange, Insert or Add. So
            ' "first.DVTIPROD" inserted at 0 leads the list, and "e.txt" inserted at 0 leaves no
            ' trace.
            project.ProductPaths.AddRange(New String() {"a.dvtiprod", "b.DvtiProd", "c.dvtisys", "d"})
            project.ProductPaths.Insert(0, "first.DVTIPROD")
            project.ProductPaths.Insert(0, "e.txt")
            project.ProductPaths.Add("f.dvtiprod.bak")
            Assert.Equal(New String() {"first.DVTIPROD", "a.dvtiprod", "b.DvtiProd"}, project.ProductPaths.Cast(Of String)().ToArray())

            project.ImagePaths.AddRange(New String() {"1.bmp", "2.JPG", "3.jpeg", "4.tif", "5.PNG", "6.gif", "7.dvtzip"})
            ' "0.Tiff" lands at index 1. The later Insert of "0.dib" at the same index is
            ' rejected, so it pushes nothing aside. The expected list shows .tif, .dib, .dvtzip
            ' and .jpe as rejected names, while .tiff, .jpeg and the others are kept.
            project.ImagePaths.Insert(1, "0.Tiff")
            project.ImagePaths.Insert(1, "0.dib")
            project.ImagePaths.Add("8.jpe")
            Assert.Equal(New String() {"1.bmp", "0.Tiff", "2.JPG", "3.jpeg", "5.PNG", "6.gif"}, project.ImagePaths.Cast(Of String)().ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ProjectTypeIsItsNumberAsText()
        Using project As New EmulatorManagerProject
            Assert.Equal("0", project.ProjectType)
            project.ProjectType = "1"
            Assert.Equal("1", project.ProjectType)
            ' ProjectType holds a number as text, so text that is not a number throws
            ' InvalidCastException.
            Assert.Throws(Of InvalidCastException)(Sub() project.ProjectType = "FrameWork")
        End Using
    End Sub

    <Fact>
    Public Sub SystemPathKeepsOnlyAnExistingDvtisys()
        Using dir As New TempFolder, project As New EmulatorManagerProject
            Dim system As String = dir.Add("camera.dvtisys")
            ' Of the four values, only the first is kept. The others are a path that does not
            ' exist, an existing file with the extension in capitals, and a .txt file.
            project.SystemPath = system
            project.SystemPath = IO.Path.Combine(dir.Path, "missing.dvtisys")
            project.SystemPath = dir.Add("upper.DVTISYS")
            project.SystemPath = dir.Add("notes.txt")
            Assert.Equal(system, project.SystemPath)
        End Using
    End Sub

End Class
