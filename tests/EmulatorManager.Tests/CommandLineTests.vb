''' <summary>
''' Runs the program as a user does, with its switches, and waits for it to end by itself.
''' </summary>
Public Class CommandLineTests

    ''' <summary>
    ''' Starts the built program under mono and wraps the program path and each argument in double
    ''' quotes, so paths with spaces such as "my pack" reach it as one argument each. A run still
    ''' alive after sixty seconds is killed and fails the test, so a program left waiting on a
    ''' dialog or on input shows up as a failure instead of a hang.
    ''' </summary>
    Private Shared Sub RunProgram(ByVal ParamArray args() As String)
        Dim program As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OBVODEXNetApplications.exe")
        Dim info As New ProcessStartInfo("mono", """" & program & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        Using run As Process = Process.Start(info)
            If Not run.WaitForExit(60000) Then
                run.Kill()
                Assert.Fail("the program did not end by itself: " & String.Join(" ", args))
            End If
        End Using
    End Sub

    <Fact>
    Public Sub PacksAFolderBesideIt()
        Using dir As New TempFolder
            dir.Add("my pack/a.bmp")
            dir.Add("my pack/sub dir/b.bmp")
            RunProgram("-z", IO.Path.Combine(dir.Path, "my pack"))
            ' "-z FOLDER" is expected to write FOLDER.dvtzip beside the folder. Its entry names
            ' start at the folder's own name, use forward slashes, and keep spaces and nesting, as
            ' in "my pack/sub dir/b.bmp".
            Assert.Equal(New String() {"my pack/a.bmp", "my pack/sub dir/b.bmp"}, FastZipTests.EntryNames(IO.Path.Combine(dir.Path, "my pack.dvtzip")))
        End Using
    End Sub

    <Fact>
    Public Sub LeavesNoBrokenArchiveWhenPackingFails()
        Using dir As New TempFolder
            dir.Add("my pack/a.bmp")
            ' Uses the ln command to make a symbolic link to a file that does not exist, so
            ' reading it fails partway through packing. The test then expects no archive at all,
            ' not a partial one.
            Process.Start("ln", "-s gone.bmp """ & IO.Path.Combine(dir.Path, "my pack", "broken.bmp") & """").WaitForExit()
            RunProgram("-z", IO.Path.Combine(dir.Path, "my pack"))
            Assert.False(File.Exists(IO.Path.Combine(dir.Path, "my pack.dvtzip")))
        End Using
    End Sub

    <Fact>
    Public Sub UnpacksIntoAFolder()
        Using dir As New TempFolder
            dir.Add("my pack/a.bmp", "image a")
            RunProgram("-z", IO.Path.Combine(dir.Path, "my pack"))
            Dim target As String = IO.Path.Combine(dir.Path, "un packed")
            Directory.CreateDirectory(target)
            ' "-u" takes the archive first and then an existing target folder. Entries keep their
            ' top folder, so a.bmp is expected at target/my pack/a.bmp with its text intact.
            RunProgram("-u", IO.Path.Combine(dir.Path, "my pack.dvtzip"), target)
            Assert.Equal("image a", File.ReadAllText(IO.Path.Combine(target, "my pack", "a.bmp")))
        End Using
    End Sub

    <Fact>
    Public Sub AppendsAFileToAnArchive()
        Using dir As New TempFolder
            dir.Add("my pack/a.bmp")
            Dim extra As String = dir.Add("extra file.jpg")
            RunProgram("-z", IO.Path.Combine(dir.Path, "my pack"))
            ' "-a" takes the file first and the archive second. The added file is expected at the
            ' archive's root under its bare name, beside the entries already there.
            RunProgram("-a", extra, IO.Path.Combine(dir.Path, "my pack.dvtzip"))
            Assert.Equal(New String() {"extra file.jpg", "my pack/a.bmp"}, FastZipTests.EntryNames(IO.Path.Combine(dir.Path, "my pack.dvtzip")))
        End Using
    End Sub

End Class
