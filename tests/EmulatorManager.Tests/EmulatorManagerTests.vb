Imports System.Collections.Specialized
Imports OBVODEX.Net.Applications
Imports OBVODEX.Net.Utils.ObvodexZip.Zip

Public Class EmulatorManagerTests

    ''' <summary>
    ''' Lines are joined with CRLF. An OTHER section sits between the two PRODUCT DESCRIPTION
    ''' sections and repeats Product ID and Software Version. The tests expect the version from
    ''' SYSTEM PARAMETERS and only the product whose own section holds a Product ID.
    ''' </summary>
    Friend Shared Function SystemFileText(ByVal softwareVersion As String) As String
        Return String.Join(vbCrLf, New String() {
            "/---SYSTEM PARAMETERS---",
            "Software Version = 0x" & softwareVersion & " (Build 12)",
            "Firmware Version = 0x00000100",
            "System Type = 5 (OBVODEX 1000 )",
            "/---PRODUCT DESCRIPTION---",
            "Product Name = First",
            "/---OTHER---",
            "Product ID = 7",
            "Software Version = 0x09090009",
            "/---PRODUCT DESCRIPTION---",
            "Product Name = Second",
            "Product ID = 2"})
    End Function

    ''' <summary>
    ''' RequestAddFiles takes and returns a StringCollection.
    ''' </summary>
    Private Shared Function Files(ByVal ParamArray paths() As String) As StringCollection
        Dim result As New StringCollection
        result.AddRange(paths)
        Return result
    End Function

    ''' <summary>
    ''' Sorted, so the assertions do not depend on the order the manager keeps.
    ''' </summary>
    Private Shared Function Sorted(ByVal paths As StringCollection) As String()
        Return paths.Cast(Of String)().OrderBy(Function(p) p).ToArray()
    End Function

    ''' <summary>
    ''' Writes a real 8 by 6 bitmap over the file that TempFolder created. Only .jpg names are saved
    ''' as JPEG; every other name, .tif included, gets BMP data.
    ''' </summary>
    Friend Shared Function AddImage(ByVal dir As TempFolder, ByVal relativePath As String) As String
        Dim path As String = dir.Add(relativePath)
        Using bmp As New Bitmap(8, 6)
            bmp.Save(path, If(path.EndsWith(".jpg"), Imaging.ImageFormat.Jpeg, Imaging.ImageFormat.Bmp))
        End Using
        Return path
    End Function

    Private Shared Function NewManager() As EmulatorManager
        ' Every manager in these tests is built after EnsureUninstallKey has run.
        StandInInstall.EnsureUninstallKey()
        Return New EmulatorManager
    End Function

    ''' <summary>
    ''' The targets that GetInstalledVersions found in these installs' folders, in their order.
    ''' </summary>
    Private Shared Function TargetsOf(ByVal ParamArray installs() As StandInInstall) As ArrayList
        ' Scans anew each time, then picks, for each install, the single target whose
        ' IntellectPath matches. Single fails if an install was found zero times or more than
        ' once. The result follows the argument order, not the scan order.
        Dim found As ArrayList = EmulatorManager.GetInstalledVersions()
        Return New ArrayList(installs.Select(Function(i) found.Cast(Of EmulatorManagerTarget)().Single(Function(t) t.IntellectPath = i.IntellectPath)).ToArray())
    End Function

    <Fact>
    Public Sub ReadsSystemDataFromItsSections()
        Using dir As New TempFolder
            Dim path As String = dir.Add("camera.dvtisys", SystemFileText("02050012"))
            Dim data As SystemData = EmulatorManager.GetSystemData(path)
            Assert.True(data.Valid)
            Assert.Equal(path, data.SystemFilePath)
            Assert.Equal("Intellect", data.SoftwareName)
            Assert.Equal("02050012", data.SoftwareVersion)
            Assert.Equal("Software Version = 0x02050012 (Build 12)", data.SoftwareVersionString)
            Assert.Equal("00000100", data.FirmwareVersion)
            ' Version text is split into two hex digits, two more, then four, with leading zeros
            ' dropped. So 02050012 reads as 2.5.12, and firmware 00000100 reads as 0.0.100.
            Assert.Equal("Intellect 2.5.12", data.FullSoftwareVersionName)
            Assert.Equal("Intellect 0.0.100", data.FullFirmwareVersionName)
            ' The system type is the text in parentheses with its spaces removed: "OBVODEX 1000 "
            ' becomes OBVODEX1000.
            Assert.Equal("OBVODEX1000", data.SystemType)
            Dim product As ProductData = CType(data.Products.Cast(Of Object)().Single(), ProductData)
            Assert.Equal("Second", product.ProductName)
            Assert.Equal("2", product.ProductID)

            ' The same text under a .txt name gives the software name FrameWork, so the name
            ' follows the extension.
            Assert.Equal("FrameWork", EmulatorManager.GetSystemData(dir.Add("camera.txt", SystemFileText("02050012"))).SoftwareName)
            Dim noType As String = dir.Add("notype.dvtisys", SystemFileText("02050012").Replace("System Type", "System Kind"))
            ' A file without its "System Type" line is invalid, and so is a file that does not
            ' exist; neither call throws.
            Assert.False(EmulatorManager.GetSystemData(noType).Valid)
            Assert.False(EmulatorManager.GetSystemData(IO.Path.Combine(dir.Path, "missing.dvtisys")).Valid)
        End Using
    End Sub

    <Fact>
    Public Sub ScoresInstalledVersionsAgainstTheSystemFile()
        Using level5 As New StandInInstall, level4 As New StandInInstall(privateBuild:="Build 99"),
              level3 As New StandInInstall(New Version(2, 5, 13, 0)), level2 As New StandInInstall(New Version(2, 6, 12, 0)),
              level1 As New StandInInstall(New Version(3, 5, 12, 0)), level0 As New StandInInstall(otherProgram:=True),
              dir As New TempFolder
            ' Levels are named by their expected score, highest first. level4 differs by its
            ' private build string; level3, level2 and level1 differ in the build, minor and major
            ' numbers of 2.5.12; level0 is another program.
            Dim installs() As StandInInstall = {level5, level4, level3, level2, level1, level0}
            For i As Integer = 0 To installs.Length - 1
                installs(i).Register("intellect score " & i)
            Next
            Dim targets As ArrayList = TargetsOf(installs)
            Dim data As SystemData = EmulatorManager.GetSystemData(dir.Add("camera.dvtisys", SystemFileText("02050012")))

            ' Each level beats every lower one even when it comes first, where a tie would lose.
            For first As Integer = 0 To 4
                Assert.Equal(0, EmulatorManager.GetBestMatchIndex(data, targets.GetRange(first, targets.Count - first)))
            Next
            ' Two equal targets give index 1, so a tie goes to the later entry; an empty list
            ' gives -1.
            Assert.Equal(1, EmulatorManager.GetBestMatchIndex(data, New ArrayList({targets(2), targets(2)})))
            Assert.Equal(-1, EmulatorManager.GetBestMatchIndex(data, New ArrayList))
        End Using
    End Sub

    <Fact>
    Public Sub FindsRegisteredInstallsAndTheBestMatchingOne()
        Using install As New StandInInstall(New Version(2, 7, 12, 0)), unlisted As New StandInInstall, dir As New TempFolder
            install.Register("intellect found")
            unlisted.Register("other program")
            Dim found As ArrayList = EmulatorManager.GetInstalledVersions()
            ' An install registered under the name "other program" is expected to be left out of
            ' the scan.
            Assert.DoesNotContain(found.Cast(Of EmulatorManagerTarget)(), Function(t) t.IntellectPath = unlisted.IntellectPath)
            Dim target As EmulatorManagerTarget = CType(TargetsOf(install)(0), EmulatorManagerTarget)
            Assert.True(target.Valid)
            Assert.Equal(IO.Path.Combine(install.Folder, "IntellectEmulator.exe"), target.EmulatorPath)
            ' FlashPath is the Flash folder of the install, written with a trailing forward slash.
            Assert.Equal(IO.Path.Combine(install.Folder, "Flash/"), target.FlashPath)
            Assert.Equal("D", target.CameraTypePrefix)

            ' Reads the system file and picks among the scanned installs by itself. A version of
            ' 02070012 matches this 2.7.12 install, and a missing file gives Nothing.
            Dim best As EmulatorManagerTarget = EmulatorManager.GetBestMatchingTarget(dir.Add("camera.dvtisys", SystemFileText("02070012")))
            Assert.Equal(install.IntellectPath, best.IntellectPath)
            Assert.Null(EmulatorManager.GetBestMatchingTarget(IO.Path.Combine(dir.Path, "missing.dvtisys")))
        End Using
    End Sub

    <Fact>
    Public Sub NamesTheEmulatorAfterTheProgramInAFolderThatTargetStringsDoesNotKnow()
        Using install As New StandInInstall(folderName:="Intellect2.5"), closer As New DialogCloser
            Dim emulator As String = IO.Path.Combine(install.Folder, "intellectEmulator.exe")
            ' Adds a second emulator file whose name differs only in case. On a case-sensitive
            ' file system the two are separate files.
            File.Copy(IO.Path.Combine(install.Folder, "IntellectEmulator.exe"), emulator)
            install.Register("intellect unknown folder")
            Assert.Equal(emulator, CType(TargetsOf(install)(0), EmulatorManagerTarget).EmulatorPath)
            ' Choosing the lowercase file is expected to show one modal dialog, which DialogCloser
            ' closes and counts.
            Assert.Equal(1, closer.Closed)
        End Using
    End Sub

    <Fact>
    Public Sub AddsImagesAsOneSequenceAndReturnsWhatItCannotAdd()
        Using dir As New TempFolder, em As EmulatorManager = NewManager()
            Dim a1 As String = AddImage(dir, "seqA/cha1.bmp")
            Dim a2 As String = AddImage(dir, "seqA/cha2.bmp")
            Dim notes As String = dir.Add("seqA/notes.txt")
            Dim broken As String = dir.Add("seqA/broken.bmp", "not an image")
            dir.Add("seqA/run.exe")
            Dim b1 As String = AddImage(dir, "seqB/cha1.bmp")
            Dim bJpg As String = AddImage(dir, "seqB/photo.jpg")

            ' Two images from one folder are added, and nothing is returned.
            Assert.Empty(em.RequestAddFiles(Files(a1, a2)))
            Assert.Equal(New String() {a1, a2}, Sorted(em.Images))
            em.RequestAddFiles(Files(b1))
            ' Adding an image from another folder replaces the whole set, so only one sequence is
            ' held at a time.
            Assert.Equal(New String() {b1}, Sorted(em.Images))
            em.RequestAddFiles(Files(bJpg))
            ' A JPEG in the same folder as b1 also replaces the set.
            Assert.Equal(New String() {bJpg}, Sorted(em.Images))
            Dim t1 As String = AddImage(dir, "seqC/cha1.tif")
            Dim t2 As String = AddImage(dir, "seqC/cha2.tif")
            em.RequestAddFiles(Files(t1, t2))
            Assert.Equal(New String() {t1, t2}, Sorted(em.Images))

            ' Adding a folder adds its images and returns the files it could not use: the text
            ' file and the .bmp that holds no image. run.exe is neither added nor returned.
            Assert.Equal(New String() {broken, notes}, Sorted(em.RequestAddFiles(Files(IO.Path.GetDirectoryName(a1)))))
            Assert.Equal(New String() {a1, a2}, Sorted(em.Images))
            em.RemoveFile(a1)
            Assert.Equal(New String() {a2}, Sorted(em.Images))
        End Using
    End Sub

    <Fact>
    Public Sub UnpacksADvtzipAndAddsItsFilesUntilDisposed()
        Using dir As New TempFolder
            AddImage(dir, "pack/my seq/x1.bmp")
            AddImage(dir, "pack/my seq/x2.bmp")
            Dim archive As String = IO.Path.Combine(dir.Path, "pack.dvtzip")
            Dim zip As New FastZip(archive)
            zip.RelativePath = IO.Path.Combine(dir.Path, "pack")
            ' Built with RelativePath set to "pack", so the entries start with "my seq/".
            zip.CreateZip(IO.Path.Combine(dir.Path, "pack", "my seq"), True, Nothing, Nothing)

            Dim em As EmulatorManager = NewManager()
            ' Adding the same archive twice succeeds both times. Each add unpacks it into an
            ' extraction folder and adds the images of "my seq".
            Assert.Empty(em.RequestAddFiles(Files(archive)))
            Assert.Empty(em.RequestAddFiles(Files(archive)))
            Dim images() As String = Sorted(em.Images)
            Assert.Equal(New String() {"x1.bmp", "x2.bmp"}, images.Select(AddressOf IO.Path.GetFileName).ToArray())
            Assert.All(images, Sub(p) Assert.True(File.Exists(p)))
            Assert.All(images, Sub(p) Assert.Equal("my seq", IO.Path.GetFileName(IO.Path.GetDirectoryName(p))))

            ' An old extraction folder that cannot be deleted (a file stands in its place here) is
            ' left for Dispose, and the bundle is unpacked anew.
            Dim extraction As String = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(images(0)))
            Directory.Delete(extraction, True)
            File.WriteAllText(extraction, "in the way")
            Assert.Empty(em.RequestAddFiles(Files(archive)))
            images = Sorted(em.Images)
            Assert.All(images, Sub(p) Assert.True(File.Exists(p)))
            ' Disposed by hand, not by Using, so the test can check afterwards that the extracted
            ' images are gone.
            em.Dispose()
            Assert.All(images, Sub(p) Assert.False(File.Exists(p)))
        End Using
    End Sub

    <Fact>
    Public Sub TakesOneValidSystemFileAndLaunchesAsFarAsThisMachineAllows()
        Using install As New StandInInstall(New Version(2, 8, 12, 0)), dir As New TempFolder, em As EmulatorManager = NewManager()
            install.Register("intellect launch")
            EmulatorManager.GetInstalledVersions()
            Dim sys As String = dir.Add("camera.dvtisys", SystemFileText("02080012"))
            Dim prod As String = dir.Add("camera.dvtiprod", SystemFileText("02080012"))
            Dim invalid As String = dir.Add("broken.dvtisys", "nothing here")

            ' Given a system file and a product file together, only the system file is taken; the
            ' product file comes back as not added.
            Assert.Equal(New String() {prod}, Sorted(em.RequestAddFiles(Files(sys, prod))))
            ' An invalid system file is returned as not added, and the valid one already held
            ' stays.
            Assert.Equal(New String() {invalid}, Sorted(em.RequestAddFiles(Files(invalid))))
            Assert.True(em.SystemFileData.Valid)
            Assert.Equal(sys, em.SystemFileData.SystemFilePath)
            Assert.Equal(install.IntellectPath, CType(em.InstalledPrograms(em.BestMatchIndex), EmulatorManagerTarget).IntellectPath)

            Dim flash As String = IO.Path.Combine(install.Folder, "Flash", "1000.flash")
            Directory.CreateDirectory(IO.Path.GetDirectoryName(flash))
            File.WriteAllText(flash, "old flash")
            Dim statuses As New List(Of String)
            AddHandler em.LauncherStatusUpdated, Sub(sender, e) statuses.Add(e.StatusString)
            em.StartEmulator()
            Assert.False(File.Exists(flash))
            ' StartEmulator deletes the old flash file first and reports these three statuses in
            ' this order. Only the first three are checked, because later steps depend on the
            ' machine.
            Assert.Equal(New String() {"Deleting existing flash file...", "Flash file deleted.", "Initializing emulator..."}, statuses.Take(3).ToArray())

            em.RemoveFile(sys)
            ' Removing the system file leaves SystemFileData invalid.
            Assert.False(em.SystemFileData.Valid)

            ' Given its own data, StartEmulator launches that and not the project's.
            File.WriteAllText(flash, "old flash")
            Using other As EmulatorManager = NewManager()
                ' A fresh manager with no files is given an explicit target, the system data and
                ' an empty ImageSequenceData. It still deletes the flash file again.
                other.StartEmulator(CType(em.InstalledPrograms(em.BestMatchIndex), EmulatorManagerTarget), EmulatorManager.GetSystemData(sys), New ImageSequenceData)
            End Using
            Assert.False(File.Exists(flash))
        End Using
    End Sub

End Class
