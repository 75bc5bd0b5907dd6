Imports ZipFile = ICSharpCode.SharpZipLib.Zip.ZipFile
Imports ZipEntry = ICSharpCode.SharpZipLib.Zip.ZipEntry
Imports OBVODEX.Net.Utils.ObvodexZip.Core
Imports OBVODEX.Net.Utils.ObvodexZip.Zip

''' <summary>
''' Each test builds real files in a TempFolder and reads the archive back with SharpZipLib's
''' ZipFile rather than with FastZip, so FastZip's output is checked independently.
''' </summary>
Public Class FastZipTests

    ''' <summary>
    ''' Lists every entry in the archive, sorted, so the assertions do not depend on the order
    ''' FastZip writes entries; a duplicated name would show up twice.
    ''' </summary>
    Friend Shared Function EntryNames(ByVal archive As String) As String()
        Using zip As New ZipFile(archive)
            Return zip.Cast(Of ZipEntry)().Select(Function(e) e.Name).OrderBy(Function(n) n).ToArray()
        End Using
    End Function

    <Fact>
    Public Sub PacksAFileAndAFolderUnderTheirOwnNamesAndAppends()
        Using dir As New TempFolder
            Dim oneFile As String = dir.Add("in/one file.bmp")
            dir.Add("in/my pack/a.bmp")
            dir.Add("in/my pack/sub/b.dvtisys")
            Dim extra As String = dir.Add("in/extra.jpg")
            ' The archive path already holds plain text, so CreateZip has to replace whatever is
            ' there rather than read it as an archive.
            Dim archive As String = dir.Add("out.dvtzip", "not yet an archive")

            Dim z As New FastZip(archive)
            ' Entry names are made relative to this folder: "in/one file.bmp" is stored as "one
            ' file.bmp", with its space kept.
            z.RelativePath = IO.Path.Combine(dir.Path, "in")
            z.CreateZip(oneFile, Nothing)
            Assert.Equal(New String() {"one file.bmp"}, EntryNames(archive))

            ' A second CreateZip starts the archive afresh, so "one file.bmp" is gone. With
            ' recursion on, the subfolder is included and names use forward slashes.
            z.CreateZip(IO.Path.Combine(dir.Path, "in", "my pack"), True, Nothing, Nothing)
            Assert.Equal(New String() {"my pack/a.bmp", "my pack/sub/b.dvtisys"}, EntryNames(archive))

            z.AppendFile(extra, Nothing)
            ' The filter is a regular expression matched against the file; "one file.bmp" does not
            ' end in ".jpg", so nothing is added.
            z.AppendFile(oneFile, "\.jpg$")
            ' Appending the folder again, without recursion, leaves a single copy of each existing
            ' name and keeps the subfolder's file.
            z.AppendDirectory(IO.Path.Combine(dir.Path, "in", "my pack"), False, Nothing, Nothing)
            Assert.Equal(New String() {"extra.jpg", "my pack/a.bmp", "my pack/sub/b.dvtisys"}, EntryNames(archive))
        End Using
    End Sub

    <Fact>
    Public Sub ExtractsReportingEachNameAndAsksBeforeReplacing()
        Using dir As New TempFolder
            dir.Add("src/pack/a.bmp", "new a")
            dir.Add("src/pack/b.bmp", "new b")
            Dim archive As String = IO.Path.Combine(dir.Path, "pack.dvtzip")
            Dim z As New FastZip(archive)
            z.RelativePath = IO.Path.Combine(dir.Path, "src")
            z.CreateZip(IO.Path.Combine(dir.Path, "src", "pack"), True, Nothing, Nothing)

            Dim names As New List(Of String)
            Dim events As New FastZipEvents
            ' The callback receives each entry's name as stored in the archive, for example
            ' "pack/a.bmp".
            events.ProcessFile = New ProcessFileDelegate(Sub(sender, e) names.Add(e.Name))
            Dim target As String = IO.Path.Combine(dir.Path, "target")
            Directory.CreateDirectory(target)
            Call New FastZip(archive, events).ExtractZip(target, Nothing)
            ' The names are sorted because the order of the callbacks is not part of what is
            ' checked.
            Assert.Equal(New String() {"pack/a.bmp", "pack/b.bmp"}, names.OrderBy(Function(n) n).ToArray())
            Assert.Equal("new a", File.ReadAllText(IO.Path.Combine(target, "pack", "a.bmp")))

            ' Both files are changed so that extracting again finds existing files and has to
            ' consult the overwrite rule.
            File.WriteAllText(IO.Path.Combine(target, "pack", "a.bmp"), "old a")
            File.WriteAllText(IO.Path.Combine(target, "pack", "b.bmp"), "old b")
            Dim asked As New List(Of String)
            ' The delegate receives a path, so only its file name is recorded. It returns True
            ' only for b.bmp, so a.bmp keeps "old a" and b.bmp gets "new b".
            Dim confirm As FastZip.ConfirmOverwriteDelegate = Function(name)
                                                                  asked.Add(IO.Path.GetFileName(name))
                                                                  Return name.EndsWith("b.bmp")
                                                              End Function
            Call New FastZip(archive).ExtractZip(target, FastZip.Overwrite.Prompt, confirm, Nothing, Nothing)
            Assert.Equal(New String() {"a.bmp", "b.bmp"}, asked.OrderBy(Function(n) n).ToArray())
            Assert.Equal("old a", File.ReadAllText(IO.Path.Combine(target, "pack", "a.bmp")))
            Assert.Equal("new b", File.ReadAllText(IO.Path.Combine(target, "pack", "b.bmp")))
        End Using
    End Sub

End Class
