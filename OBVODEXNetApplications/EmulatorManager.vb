' Manages launching an emulator for a chosen system file and image sequence. RequestAddFiles takes
' files, folders and zipped bundles. EnumerateRequestedFiles expands folders and extracts bundles
' into numbered temporary folders, and AddEnumeratedFiles then sends each path, by extension, to
' AddImage or AddSystemFile. A valid system file is parsed by GetSystemData; when automatic
' selection is on, GetBestMatchIndex matches it against the installations read from the registry
' uninstall key to pick the target. StartEmulator runs an EmulatorLauncher through fixed steps and
' returns a process id or -1, while the extension lists and installations are shared and temporary
' folders are per instance.
Imports System.IO
Imports Microsoft.Win32
Imports OBVODEX.Net.Utils.ObvodexZip
Imports OBVODEX.Net.Utils.ObvodexZip.Core
Imports OBVODEX.Net.Utils.ObvodexZip.Zip
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing

''' <summary>
''' Derives from Component so it can be disposed like other components. Dispose removes the base
''' temporary folder and everything extracted below it.
''' </summary>
Public Class EmulatorManager
    Inherits System.ComponentModel.Component

    ''' <summary>
    ''' Path under LocalMachine whose subkeys GetInstalledVersions walks; RKVN_PATH names the value
    ''' read from each matching subkey to find the install folder.
    ''' </summary>
    Const RK_OBVODEX_INSTALLED_SOFTWARE = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
    Const RKVN_PATH As String = "UninstallString"
    Const RKVN_NAME As String = "DisplayName"
    Const RKVN_ICON As String = "DisplayIcon"

    ''' <summary>
    ''' Index into installedVersions from the last automatic match in AddSystemFile; it is -1 until
    ''' then, and BestMatchIndex exposes it.
    ''' </summary>
    Private autoTargetIndex As Integer

    ''' <summary>
    ''' Windows API declarations that fill a caller-sized StringBuilder. The shared wrappers with
    ''' the same names further down overload them and return the filled text.
    ''' </summary>
    <DllImport("kernel32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, _
        SetLastError:=True)> _
    Private Shared Function GetShortPathName( _
        ByVal strLongPath As String, _
        ByVal objStringBuilder As System.Text.StringBuilder, _
        ByVal intBufferSize As Integer) As Integer
    End Function

    <DllImport("kernel32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, _
        SetLastError:=True)> _
    Private Shared Function GetLongPathName( _
        ByVal strShortPath As String, _
        ByVal objStringBuilder As System.Text.StringBuilder, _
        ByVal intBufferSize As Integer) As Integer
    End Function

    ''' <summary>
    ''' Holds lower-case extensions without the dot. Because these lists are Shared but filled in
    ''' every constructor, each new instance appends the same entries again; lookups use only
    ''' Contains, so repeats change no result.
    ''' </summary>
    Private Shared supportedFileTypes As New Collections.Specialized.StringCollection

    Private Shared supportedImageFileTypes As New Collections.Specialized.StringCollection

    Private Shared supportedSystemFileTypes As New Collections.Specialized.StringCollection

    ''' <summary>
    ''' Installations found in the registry, shared by all instances and cleared and refilled in
    ''' place by GetInstalledVersions, so an ArrayList returned earlier shows the new contents.
    ''' installedVersionsChecked becomes True only after a scan finishes without an exception.
    ''' </summary>
    Private Shared installedVersions As New ArrayList
    Private Shared installedVersionsChecked As Boolean

    Private target As EmulatorManagerTarget
    Private sysFileData As SystemData
    Private imagesData As ImageSequenceData

    Private Shared Sub InitializeSupportedImageFileTypes()
        With supportedImageFileTypes
            .AddRange(New String() {"bmp", "jpg", "jpeg", "png", "tiff", "tif", "gif", "dib", "jpe", "jfif"})
        End With
    End Sub

    Private Shared Sub InitializeSupportedSystemFileTypes()
        With supportedSystemFileTypes
            .AddRange(New String() {"dvtisys", "dvtiprod"})
        End With
    End Sub

    Private Shared Sub InitializeSupportedFileTypes()
        With supportedFileTypes
            .AddRange(New String() {"dvtisys", "dvtiprod", "flash", "exe", "bmp", "jpg", "jpeg", _
                            "png", "tiff", "tif", "gif", "dvtzip", "dib", "jpe", "jfif"})
        End With
    End Sub

    ''' <summary>
    ''' Gives every text field an empty value so that Equals calls such as the one in RemoveFile
    ''' have a string to work on, and keeps the data invalid until a system file is accepted.
    ''' </summary>
    Private Sub InitializeSystemFileData()
        With sysFileData
            .SystemFilePath = String.Empty
            .SoftwareVersion = String.Empty
            .FirmwareVersion = String.Empty
            .SoftwareName = String.Empty
            .FullSoftwareVersionName = String.Empty
            .FullFirmwareVersionName = String.Empty
            .SystemType = String.Empty
            .Valid = False
        End With
    End Sub

    ''' <summary>
    ''' Starts with an empty directory so that AddImage's directory comparison has a value for the
    ''' first image.
    ''' </summary>
    Private Sub InitializeImagesData()
        With imagesData
            .Directory = String.Empty
            .Prefix = String.Empty
            .SequenceType = ImageSequenceTypeEnum.auto
        End With
    End Sub

    ''' <summary>
    ''' Creates the first free EMfiles folder under the system temp path and stores it under the key
    ''' "base". Bundle extraction folders are created below it, and DeleteTempFolder removes it with
    ''' all contents.
    ''' </summary>
    Private Sub InitializePaths()
        pathEMTemp = GetTempFolder(Path.GetTempPath(), "EMfiles")
        tempFolders.Add("base", pathEMTemp)
    End Sub

    ''' <summary>
    ''' requestedFiles is the last list given to RequestAddFiles; imagePaths holds the accepted
    ''' images; tempFolders maps "base" and each bundle path to its folder; decompressedFiles
    ''' gathers the entry names reported during one extraction.
    ''' </summary>
    Private requestedFiles As New Collections.Specialized.StringCollection
    Private imagePaths As New Collections.Specialized.StringCollection
    Private tempFolders As New SortedList
    Private decompressedFiles As New Collections.Specialized.StringCollection
    Private pathEMTemp As String

    ''' <summary>
    ''' InitializePaths creates a real folder on disk for every instance. The registry is scanned on
    ''' construction only while no earlier scan has finished successfully.
    ''' </summary>
    Public Sub New()

        InitializeSupportedFileTypes()
        InitializeSupportedImageFileTypes()
        InitializeSupportedSystemFileTypes()

        InitializeSystemFileData()
        InitializeImagesData()
        InitializePaths()

        If Not installedVersionsChecked Then
            GetInstalledVersions()
        End If

        ' By default, adding a system file selects a target automatically, and images must share
        ' one directory and one extension.
        autoSelectVersion = True
        checkImagePath = True
        autoTargetIndex = -1

    End Sub

    ''' <summary>
    ''' The base temporary folder is deleted whether Dispose is called directly or from the
    ''' finalizer, so extracted files do not stay on disk in either case.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        If Not tempFolders Is Nothing Then
            DeleteTempFolder()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Replaces the previous request list, expands it and adds the results. The returned collection
    ''' holds the rejected paths: unsupported extensions, images that fail to load and system files
    ''' that fail to parse. An empty input returns an empty collection.
    ''' </summary>
    Public Function RequestAddFiles(ByVal files As Collections.Specialized.StringCollection) As Collections.Specialized.StringCollection
        requestedFiles = files
        Return AddEnumeratedFiles(EnumerateRequestedFiles)
    End Function

    ''' <summary>
    ''' Matches by exact string. A system file is only marked invalid and keeps its other fields,
    ''' while an image is removed from the list. Removing the last image clears the directory so
    ''' that it no longer describes an empty sequence.
    ''' </summary>
    Public Sub RemoveFile(ByVal filePath As String)
        If sysFileData.SystemFilePath.Equals(filePath) Then
            sysFileData.Valid = False
        ElseIf imagePaths.Contains(filePath) Then
            imagePaths.Remove(filePath)
            If imagePaths.Count <= 0 Then
                imagesData.Directory = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the target picked by AddSystemFile or SetTargetByIndex; if none has been set, the
    ''' result is -1.
    ''' </summary>
    Public Function StartEmulator() As Integer
        Return StartEmulator(target)
    End Function

    Public Function StartEmulator(ByVal target As EmulatorManagerTarget) As Integer
        Return StartEmulator(target, sysFileData, imagesData)
    End Function

    ''' <summary>
    ''' Runs the launcher steps in order: delete the flash file, start the emulator, send the system
    ''' file, close the unmanaged emulator, start the program. A step runs only if the previous one
    ''' returned True. The first False, a missing or invalid target, an invalid system file or any
    ''' exception gives -1; success returns IntellectPID.
    ''' </summary>
    Public Function StartEmulator(ByVal target As EmulatorManagerTarget, ByVal systemFileData As SystemData, ByVal imageData As ImageSequenceData) As Integer

        If Not target Is Nothing Then
            If systemFileData.Valid And target.Valid Then

                ' Assigning the WithEvents field is what connects this launcher's status and exit
                ' events to the handlers at the end of the class.
                launcher = New EmulatorLauncher(target, systemFileData, imageData)

                ' Only the first parsed product is passed on; "-1" is sent when the system file
                ' listed no product.
                If Not systemFileData.Products Is Nothing AndAlso systemFileData.Products.Count > 0 Then
                    Dim prodInUse As ProductData = CType(systemFileData.Products.Item(0), ProductData)
                    launcher.StartupProductID = prodInUse.ProductID
                Else
                    launcher.StartupProductID = "-1"
                End If

                Try
                    If launcher.DeleteFlashFile Then
                        If launcher.StartEmulator Then
                            If launcher.SendSystemFile Then
                                If launcher.CloseUnmanagedEmulator Then
                                    If launcher.StartIntellect Then
                                        Return launcher.IntellectPID
                                    Else
                                        GoTo startFail
                                    End If
                                Else
                                    GoTo startFail
                                End If
                            Else
                                GoTo startFail
                            End If
                        Else
                            GoTo startFail
                        End If
                    End If
                Catch ex As Exception
                End Try
            Else
                GoTo startFail
            End If
        End If
startFail:
        Return -1
    End Function


    ''' <summary>
    ''' Lists the subkey names of the Windows uninstall key and keeps those that start with either
    ''' accepted prefix. For each one kept, the executable path is built from UninstallString, and
    ''' the target is added only if EmulatorManagerTarget reports it valid. An exception shows its
    ''' message in a box, leaves installedVersionsChecked False and returns whatever was collected
    ''' before the failure.
    ''' </summary>
    Public Shared Function GetInstalledVersions() As ArrayList

        Dim installedProgramNames As New Collections.Specialized.StringCollection
        Dim lmKey As RegistryKey
        lmKey = Registry.LocalMachine

        Dim intellectInstallations As ArrayList
        intellectInstallations = installedVersions

        intellectInstallations.Clear()

        Try
            Dim keyRead As RegistryKey
            Dim keyInfo As RegistryKey

            Dim progExecutable As String
            Dim displayName As String
            Dim progDir As String
            Dim intellectTarget As EmulatorManagerTarget

            keyRead = lmKey.OpenSubKey(RK_OBVODEX_INSTALLED_SOFTWARE)

            installedProgramNames.AddRange(keyRead.GetSubKeyNames)

            Dim enumPrograms As System.Collections.Specialized.StringEnumerator = installedProgramNames.GetEnumerator

            While enumPrograms.MoveNext()

                displayName = enumPrograms.Current

                ' Matches the subkey name, not its DisplayName value, and the comparison is
                ' case-sensitive.
                If displayName.StartsWith("OBVODEX intellect") Or displayName.StartsWith("intellect") Then
                    progExecutable = "intellect.exe"
                Else
                    progExecutable = String.Empty
                End If

                If Not progExecutable.Equals(String.Empty) Then

                    keyInfo = keyRead.OpenSubKey(displayName)

                    Dim installPath As String
                    installPath = CStr(keyInfo.GetValue(RKVN_PATH))
                    keyInfo.Close()
                    progDir = GetLongPathName(Path.Combine(Path.GetDirectoryName(installPath.Split(" "c)(0)), progExecutable), DirectoryPathLength.WindowsXP)
                    intellectTarget = New EmulatorManagerTarget(progDir)

                    If intellectTarget.Valid Then
                        intellectInstallations.Add(intellectTarget)
                    End If

                End If

            End While

            ' Closes the Uninstall key and the LocalMachine root handle; each subkey was closed
            ' in the loop.
            keyRead.Close()
            lmKey.Close()

            installedVersionsChecked = True

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return intellectInstallations

    End Function


    ''' <summary>
    ''' Parses a system file as ASCII text. A line starting with "/-" is a header; its text selects
    ''' the parameter section or the product section, and any other header leaves both. The first
    ''' Software Version, Firmware Version and System Type lines are captured, along with the
    ''' product name and ID. The result is valid only when all three parameter lines were found and
    ''' parsed.
    ''' </summary>
    Public Shared Function GetSystemData(ByVal path As String) As SystemData

        Dim sysData As New SystemData

        If File.Exists(path) Then

            sysData.SystemFilePath = path
            Dim sysReader As System.IO.StreamReader
            Dim stream As System.IO.Stream
            Dim line As String
            Dim extension As String

            Dim systemParamaterHeader As String
            Dim versionKeySw As String
            Dim versionKeyFw As String
            Dim systemType As String
            Dim productSectionHeader As String
            Dim productNameKey As String
            Dim productIDKey As String
            Dim inParamSection As Boolean = False
            Dim inProductSection As Boolean = False
            Dim swFound As Boolean = False
            Dim fwFound As Boolean = False
            Dim sysTypeFound As Boolean = False
            Dim productNameFound As Boolean = False
            Dim productIDFound As Boolean = False

            Dim product As ProductData

            systemParamaterHeader = "SYSTEM PARAMETERS"
            versionKeySw = "Software Version"
            versionKeyFw = "Firmware Version"
            systemType = "System Type"
            productSectionHeader = "PRODUCT DESCRIPTION"
            productNameKey = "Product Name"
            productIDKey = "Product ID"

            extension = System.IO.Path.GetExtension(path)

            ' String.Compare here is case-sensitive, so only exactly lower-case .dvtisys or
            ' .dvtiprod give the first name; any other extension gives the second.
            If ((String.Compare(extension, ".dvtisys") = 0) Or (String.Compare(extension, ".dvtiprod") = 0)) Then
                sysData.SoftwareName = "Intellect"
            Else
                sysData.SoftwareName = "FrameWork"
            End If

            ' If the file cannot be opened, a message box is shown and the method returns at once
            ' with Valid False; SystemFilePath and SoftwareName are already set.
            Try
                stream = File.OpenRead(path)
            Catch ex As Exception
                MsgBox("File cannot be opened for reading.")
                sysData.Valid = False
                Return sysData
            End Try

            sysReader = New StreamReader(stream, System.Text.Encoding.ASCII)

            Try
                Do While sysReader.Peek > -1
                    line = sysReader.ReadLine

                    ' Drops the slash, then trims dashes from both ends: "/---SYSTEM
                    ' PARAMETERS---" becomes "SYSTEM PARAMETERS". The match is exact and
                    ' case-sensitive, so surrounding spaces would stop a header from matching.
                    If line.StartsWith("/-") Then
                        line = line.Substring(1).Trim(New Char() {"-"c})

                        If String.Compare(line, systemParamaterHeader) = 0 Then
                            inParamSection = True
                        Else
                            inParamSection = False
                        End If

                        ' Each product header starts a new ProductData. Any other header clears
                        ' both found flags so that a later product section can collect again.
                        If String.Compare(line, productSectionHeader) = 0 Then
                            inProductSection = True
                            product = New ProductData
                        Else
                            inProductSection = False
                            productNameFound = False
                            productIDFound = False
                        End If

                    End If

                    If inParamSection Then

                        If Not swFound Then
                            If line.StartsWith(versionKeySw) Then
                                sysData.SoftwareVersionString = line
                                ' Takes the eight characters after the first "0x". "Software
                                ' Version = 0x02050012" gives "02050012". A line with fewer than
                                ' eight characters after "0x" makes Substring throw, and the file
                                ' is then invalid.
                                sysData.SoftwareVersion = line.Substring(line.IndexOf("0x") + 2, 8)
                                swFound = True
                            End If
                        End If

                        If Not fwFound Then
                            If line.StartsWith(versionKeyFw) Then
                                sysData.FirmwareVersionString = line
                                ' Firmware uses the same rule as the software version: eight
                                ' characters after the first "0x".
                                sysData.FirmwareVersion = line.Substring(line.IndexOf("0x") + 2, 8)
                                fwFound = True
                            End If
                        End If

                        ' Only the first System Type line in a parameter section is used; later
                        ' ones are skipped once sysTypeFound is set.
                        If Not sysTypeFound Then
                            If line.StartsWith(systemType) Then
                                Dim index As Integer
                                Dim length As Integer
                                index = line.IndexOf("(") + 1
                                length = line.IndexOf(")") - index

                                ' Keeps the text between the first "(" and the first ")", with all
                                ' spaces removed. "(Model A 1 )" gives "ModelA1". A line without
                                ' both brackets makes Substring throw, and the file is then invalid.
                                sysData.SystemType = line.Substring(index, length).TrimEnd.Replace(" ", Nothing)
                                sysTypeFound = True
                            End If
                        End If

                    End If

                    If inProductSection Then

                        If Not productNameFound Then

                            If line.StartsWith(productNameKey) Then
                                ' Takes everything after the first "=" and trims spaces: "Product
                                ' Name = Alpha" gives "Alpha". A line without "=" keeps the whole
                                ' line, because IndexOf returns -1 and the substring starts at 0.
                                product.ProductName = line.Substring(line.IndexOf("=") + 1).Trim(New Char() {" "c})
                                productNameFound = True
                            End If

                        End If

                        If Not productIDFound Then

                            If line.StartsWith(productIDKey) Then
                                product.ProductID = line.Substring(line.IndexOf("=") + 1).Trim(New Char() {" "c})
                                productIDFound = True
                            End If

                        End If

                        ' The list is rebuilt on every line once both values are known, so
                        ' Products always holds exactly one entry, the last complete product.
                        If productNameFound And productIDFound Then
                            sysData.Products = New ArrayList
                            sysData.Products.Add(product)
                        End If

                    End If

                Loop
            Catch ex As ArgumentOutOfRangeException
                ' A version or type line too short for its Substring ends parsing here. Clearing
                ' swFound makes the whole result invalid. The reader is closed in every case,
                ' including other exceptions, which propagate.
                swFound = False
            Finally
                sysReader.Close()
            End Try

            ' Full names need both eight-character version strings, which SetFullVersionNames cuts
            ' by position.
            If swFound And fwFound Then
                sysData = SetFullVersionNames(sysData)
            End If

            If swFound And fwFound And sysTypeFound Then
                sysData.Valid = True
            Else
                sysData.Valid = False
            End If

            Return sysData
        Else

            sysData.Valid = False

            Return sysData

        End If

    End Function

    ''' <summary>
    ''' Scores each target from 0 to 5. A matching software name gives 1, then matching major, minor
    ''' and build give 2, 3 and 4 in turn, and a build label found in the version line gives 5. A
    ''' level is tested only when all earlier levels match. Because ties use &gt;=, the last of
    ''' equally scored targets wins; bestIndex is -1 only for an empty list.
    ''' </summary>
    Public Shared Function GetBestMatchIndex(ByVal sysData As SystemData, ByVal targets As ArrayList) As Integer

        Dim sysSwVersionString As String
        Dim sysSoftwareName As String
        Dim sysSwVersionMajor As Integer
        Dim sysSwVersionMinor As Integer
        Dim sysSwVersionBuild As Integer

        sysSwVersionString = sysData.SoftwareVersion

        sysSoftwareName = sysData.SoftwareName

        ' Val reads the digits as decimal. For "02050012", major is 2 from characters 0–1, minor
        ' is 5 from 2–3, and build is 12 from 6–7; characters 4–5 are not compared.
        sysSwVersionMajor = Val(sysSwVersionString.Substring(0, 2))
        sysSwVersionMinor = Val(sysSwVersionString.Substring(2, 2))
        sysSwVersionBuild = Val(sysSwVersionString.Substring(6, 2))

        'system build string for comparison
        Dim sysSwVersionLine As String

        sysSwVersionLine = sysData.SoftwareVersionString

        'set internal maximum to -1
        Dim maxPoints As Integer
        maxPoints = -1

        'set return value for best match to -1
        Dim bestIndex As Integer
        bestIndex = -1

        'setup index
        Dim index As Integer
        index = 0

        Dim current As EmulatorManagerTarget
        Dim points As Integer = 0
        Dim enumTargets As IEnumerator

        'enumerate through entire list of installed versions (targets)
        enumTargets = targets.GetEnumerator
        Do While enumTargets.MoveNext
            current = enumTargets.Current
            'determine match level of target (points 0-5)
            points = 0
            If current.IntellectVersionInfo.InternalName = sysSoftwareName Then
                points = 1
                If current.IntellectVersionInfo.FileMajorPart = sysSwVersionMajor Then
                    points = 2
                    If current.IntellectVersionInfo.FileMinorPart = sysSwVersionMinor Then
                        points = 3
                        If current.IntellectVersionInfo.FileBuildPart = sysSwVersionBuild Then
                            points = 4
                            ' Level 5 needs the target's PrivateBuild or SpecialBuild text to
                            ' appear anywhere in the full "Software Version" line of the
                            ' system file. An empty text matches nothing.
                            If (current.IntellectVersionInfo.PrivateBuild <> "" AndAlso sysSwVersionLine.IndexOf(current.IntellectVersionInfo.PrivateBuild) >= 0) Or (current.IntellectVersionInfo.SpecialBuild <> "" AndAlso sysSwVersionLine.IndexOf(current.IntellectVersionInfo.SpecialBuild) >= 0) Then
                                points = 5
                            End If
                        End If
                    End If
                End If
            End If

            'determine if current target is higher up the chain
            If points >= maxPoints Then
                maxPoints = points
                bestIndex = index
            End If
            index = index + 1
        Loop

        'return the index of the installed version best matching the system file
        Return bestIndex

    End Function

    ''' <summary>
    ''' Makes sure the registry has been scanned, parses the file and returns the best-scoring
    ''' installation. It returns Nothing when the file is invalid or no installations are known.
    ''' </summary>
    Public Shared Function GetBestMatchingTarget(ByVal path As String) As EmulatorManagerTarget

        If Not installedVersionsChecked Then
            GetInstalledVersions()
        End If

        Dim sysData As SystemData
        Dim intelList As ArrayList
        Dim bestIndex As Integer

        'Get the system file data from the file in question
        sysData = GetSystemData(path)
        ' A missing or invalid file has no software version to match.
        If Not sysData.Valid Then Return Nothing

        'Get the array list of intellect installations
        intelList = installedVersions

        'Find the best matching version
        bestIndex = EmulatorManager.GetBestMatchIndex(sysData, intelList)

        'Check it.
        If bestIndex <> -1 Then
            Return CType(intelList.Item(bestIndex), EmulatorManagerTarget)
        Else
            Return Nothing
        End If

    End Function

    Private Function EnumerateRequestedFiles() As Collections.Specialized.StringCollection
        '=======================================================================================
        'Enumerates the paths (files or folders) that are contained within requestedFiles and
        'converts them to a list of actual file paths. This is required since the requestedFiles
        'collection will contain paths to folders and fully enumerated file paths.
        '=======================================================================================
        Dim tempFiles As New Collections.Specialized.StringCollection
        'setup the Enumerator for scanning requestedFiles
        Dim enumFilesReq As Collections.Specialized.StringEnumerator
        Dim requestedFile As String
        Dim fileExtension As String
        enumFilesReq = requestedFiles.GetEnumerator
        'walk the requestedFiles property list---------------
        'since the list may contain folder paths as well as file paths, we first
        'enumerate all files before they are actually added,
        'to allow the processing of folder of files as a batch.
        While enumFilesReq.MoveNext
            requestedFile = enumFilesReq.Current
            'check that the enumerated object is actually a file and exists
            If File.Exists(requestedFile) Then
                'file is actually a file, so check if the image is zipped
                'to determine whether or not to decompress the file
                Dim extractionFolder As String
                Dim decompressedFile As String
                fileExtension = Path.GetExtension(requestedFile).TrimStart(New Char() {"."c}).ToLower

                If fileExtension.Equals("dvtzip") Then
                    ' Cleared for each bundle because ProcessDecompressedFile appends to it during
                    ' Decompress. The names gathered are joined to that bundle's extraction
                    ' folder. If no folder could be created, nothing is extracted and the bundle
                    ' adds no files.
                    decompressedFiles.Clear()
                    ' A bundle added a second time has its old extraction folder deleted and
                    ' its key removed. SortedList.Add would throw on the duplicate key.
                    ' A folder that cannot be deleted stays under the base folder until Dispose.
                    If tempFolders.Contains(requestedFile) Then
                        Try
                            Directory.Delete(tempFolders.Item(requestedFile), True)
                        Catch

                        End Try
                        tempFolders.Remove(requestedFile)
                    End If
                    ' Each bundle gets its own numbered folder under the base folder, for example
                    ' extraction0 and then extraction1.
                    extractionFolder = GetTempFolder(pathEMTemp, "extraction")
                    If Not (extractionFolder.Equals(String.Empty)) Then
                        tempFolders.Add(requestedFile, extractionFolder)
                        Decompress(requestedFile, extractionFolder)
                    End If
                    Dim enumDecompressedFiles As Collections.Specialized.StringEnumerator
                    enumDecompressedFiles = decompressedFiles.GetEnumerator
                    While enumDecompressedFiles.MoveNext
                        decompressedFile = enumDecompressedFiles.Current
                        tempFiles.Add(Path.Combine(extractionFolder, decompressedFile))
                    End While
                Else
                    'file is not zipped, so add the complete file path to the list
                    tempFiles.Add(requestedFile)
                End If

            Else
                'check if the enumerated object is a folder/directory
                'if it is, enumerate all files in the folder and add them to the list
                If Directory.Exists(requestedFile) Then
                    ' Images returns imagePaths itself, so adding a folder discards the current
                    ' image sequence. Only files directly in the folder are listed; subfolders are
                    ' not searched.
                    Images.Clear()
                    Dim dirInfo As New DirectoryInfo(requestedFile)
                    Dim files() As FileInfo = dirInfo.GetFiles
                    For Each thisFile As FileInfo In files
                        tempFiles.Add(thisFile.FullName)
                    Next
                End If
            End If
        End While

        Return tempFiles

    End Function

    ''' <summary>
    ''' Sends each path by its lower-case extension. Images go to AddImage and dvtisys or dvtiprod
    ''' files go to AddSystemFile. A False result, or an extension not in supportedFileTypes, puts
    ''' the path in the returned list. Supported types that are neither images nor system files,
    ''' such as exe, flash or dvtzip, are neither added nor excluded.
    ''' </summary>
    Private Function AddEnumeratedFiles(ByVal Files As Collections.Specialized.StringCollection) As Collections.Specialized.StringCollection

        Dim extension As String
        Dim fileName As String
        Dim filePath As String
        Dim excludedFiles As New Collections.Specialized.StringCollection

        Dim imageCounter As Integer = 0
        Dim systemCounter As Integer = 0

        Dim enumFiles As Collections.Specialized.StringEnumerator
        enumFiles = Files.GetEnumerator
        While enumFiles.MoveNext
            filePath = enumFiles.Current
            fileName = Path.GetFileName(filePath)
            extension = Path.GetExtension(fileName).TrimStart(New Char() {"."c}).ToLower
            'add only if the file is of a supported type
            If supportedFileTypes.Contains(extension) Then
                If supportedImageFileTypes.Contains(extension) Then
                    If AddImage(filePath) Then
                        imageCounter = imageCounter + 1
                    Else
                        excludedFiles.Add(filePath)
                    End If
                ElseIf supportedSystemFileTypes.Contains(extension) Then
                    If AddSystemFile(filePath) Then
                        systemCounter = systemCounter + 1
                    Else
                        excludedFiles.Add(filePath)
                    End If
                End If
            Else
                excludedFiles.Add(filePath)
            End If

        End While

        Return excludedFiles

    End Function

    ''' <summary>
    ''' An image already in the list returns True without being reopened. Any other image must load
    ''' through Image.FromFile. It is disposed at once so the file is not held open; only a
    ''' successful load matters.
    ''' </summary>
    Private Function AddImage(ByVal imagePath As String) As Boolean

        Dim currentImage As Image
        Dim fileName As String
        Dim extension As String

        'check if image has already been added
        If imagePaths.Contains(imagePath) Then
            Return True
        End If

        Dim isFirstImage As Boolean = False
        Dim isSameExtension As Boolean = False
        Dim isSameDirectory As Boolean = False

        'extract required info from filePath and fileName
        fileName = Path.GetFileName(imagePath)
        extension = Path.GetExtension(fileName).TrimStart(New Char() {"."c}).ToLower

        'try to open the image -- if this fails, then return false
        Try
            currentImage = Image.FromFile(imagePath)
        Catch
            Return False
        Finally
            If Not currentImage Is Nothing Then currentImage.Dispose()
        End Try

        'the image passed successfully, so check data consistency

        'only check image path if set to do so
        If checkImagePath Then

            'is this the first image
            isFirstImage = imagePaths.Count.Equals(0)

            'is the image in the same directory as the previous ones
            isSameDirectory = imagesData.Directory.Equals(Path.GetDirectoryName(imagePath) & "\")

            'is the image of the same file type as the previous ones
            isSameExtension = extension.ToUpper.Equals(imagesData.Extension)

            ' The list is cleared when images are already held and the new one differs from
            ' the stored directory or extension. A new sequence therefore replaces the old one
            ' instead of mixing with it.
            If Not (isFirstImage) And Not (isSameDirectory And isSameExtension) Then
                imagePaths.Clear()
            End If
        End If

        ' Set for every accepted image, so after a reset they describe the newest image. With
        ' checkImagePath False, images from different folders accumulate, and only the last
        ' image's folder and type are kept.
        imagesData.Directory = Path.GetDirectoryName(imagePath) & "\"
        imagesData.FileType = GetImageTypeEnum(extension)
        imagesData.Extension = extension.ToUpper
        imagePaths.Add(imagePath)
        Return True
    End Function

    ''' <summary>
    ''' Only dvtisys files can be accepted; dvtiprod and anything else return False and are reported
    ''' as excluded. A valid file replaces sysFileData even when automatic selection is off, and an
    ''' invalid one leaves it unchanged. With automatic selection on, target becomes Nothing only
    ''' when no installations are known.
    ''' </summary>
    Private Function AddSystemFile(ByVal sysPath As String) As Boolean
        Dim fileName As String = System.IO.Path.GetFileName(sysPath)
        Dim extension As String = System.IO.Path.GetExtension(fileName).TrimStart(New Char() {"."c}).ToLower
        Dim sysData As New SystemData
        If extension.Equals("dvtisys") Then
            sysData = GetSystemData(sysPath)
            If sysData.Valid Then
                sysFileData = sysData
                If autoSelectVersion Then
                    autoTargetIndex = GetBestMatchIndex(sysData, installedVersions)
                    If autoTargetIndex <> -1 Then
                        target = CType(installedVersions.Item(autoTargetIndex), EmulatorManagerTarget)
                    Else
                        target = Nothing
                    End If
                End If
            Else
                Return False
            End If

        ElseIf extension.Equals("dvtiprod") Then
            Return False
        Else
            Return False
        End If
        Return True
    End Function

    Private Function AfterAddFiles(ByVal Files As Collections.Specialized.StringCollection)

        Throw New System.NotSupportedException("This function is not currently supported")

    End Function

    ''' <summary>
    ''' Negative indexes are ignored. An index at or beyond installedVersions.Count makes
    ''' ArrayList.Item throw ArgumentOutOfRangeException.
    ''' </summary>
    Private Sub SetTargetByIndex(ByVal index As Integer)

        If index >= 0 Then
            target = CType(installedVersions.Item(index), EmulatorManagerTarget)
        End If

    End Sub

    ''' <summary>
    ''' Deletes the base folder recursively, which also removes every extraction folder below it.
    ''' Failures, for example files still in use, are ignored.
    ''' </summary>
    Private Sub DeleteTempFolder()

        Try
            Dim tempDir As String
            tempDir = tempFolders.Item("base")

            Directory.Delete(tempDir, True)

        Catch

        End Try

    End Sub

    ''' <summary>
    ''' Does nothing unless the source file exists with a .dvtzip extension in any case and the
    ''' destination folder already exists. The ProcessFile callback, wired to
    ''' ProcessDecompressedFile, is what fills decompressedFiles during extraction.
    ''' </summary>
    Private Sub Decompress(ByVal srcPath As String, ByVal destPath As String)

        If Not (File.Exists(srcPath) And Path.GetExtension(srcPath).ToLower.Equals(".dvtzip")) Then Exit Sub

        Dim extractEvents As New FastZipEvents()
        extractEvents.ProcessFile = New ProcessFileDelegate(AddressOf ProcessDecompressedFile)
        Dim zip As OBVODEX.Net.Utils.ObvodexZip.Zip.FastZip
        zip = New OBVODEX.Net.Utils.ObvodexZip.Zip.FastZip(srcPath, extractEvents)

        If System.IO.Directory.Exists(destPath) Then
            zip.ExtractZip(destPath, vbNullString)
        End If

        zip = Nothing
        extractEvents = Nothing

    End Sub

    Private Sub ProcessDecompressedFile(ByVal sender As Object, ByVal e As OBVODEX.Net.Utils.ObvodexZip.Core.ScanEventArgs)
        ' Entry names may use forward slashes; they are converted to the platform separator, so
        ' "img/a.bmp" becomes "img\a.bmp" on Windows before Path.Combine joins it to the folder.
        decompressedFiles.Add(e.Name.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar))
    End Sub

    ''' <summary>
    ''' Splits each eight-character version into two, two and four characters, removes leading zeros
    ''' and shows an all-zero part as 0. "02050012" gives SoftwareName followed by " 2.5.12". The
    ''' firmware name is built the same way and also starts with SoftwareName.
    ''' </summary>
    Private Shared Function SetFullVersionNames(ByVal sysData As SystemData) As SystemData
        Dim softwareVersionString As String
        Dim firmwareVersionString As String
        Dim versionMajor As String
        Dim versionMinor As String
        Dim versionBuild As String

        Dim majorNumber As String
        Dim minorNumber As String
        Dim buildNumber As String

        softwareVersionString = sysData.SoftwareVersion
        firmwareVersionString = sysData.FirmwareVersion

        majorNumber = softwareVersionString.Substring(0, 2)
        versionMajor = majorNumber.TrimStart(New Char() {"0"c})
        minorNumber = softwareVersionString.Substring(2, 2)
        versionMinor = minorNumber.TrimStart(New Char() {"0"c})
        buildNumber = softwareVersionString.Substring(4, 4)
        versionBuild = buildNumber.TrimStart(New Char() {"0"c})
        If versionMajor.Length = 0 Then versionMajor = "0"
        If versionMinor.Length = 0 Then versionMinor = "0"
        If versionBuild.Length = 0 Then versionBuild = "0"
        sysData.FullSoftwareVersionName = sysData.SoftwareName & " " & versionMajor & "." & versionMinor & "." & versionBuild

        majorNumber = firmwareVersionString.Substring(0, 2)
        versionMajor = majorNumber.TrimStart(New Char() {"0"c})
        minorNumber = firmwareVersionString.Substring(2, 2)
        versionMinor = minorNumber.TrimStart(New Char() {"0"c})
        buildNumber = firmwareVersionString.Substring(4, 4)
        versionBuild = buildNumber.TrimStart(New Char() {"0"c})
        If versionMajor.Length = 0 Then versionMajor = "0"
        If versionMinor.Length = 0 Then versionMinor = "0"
        If versionBuild.Length = 0 Then versionBuild = "0"
        sysData.FullFirmwareVersionName = sysData.SoftwareName & " " & versionMajor & "." & versionMinor & "." & versionBuild

        Return sysData
    End Function

    Private Shared Function GetImageTypeEnum(ByVal Extension As String) As ImageTypeEnum
        ' Keeps the text after the first dot, if there is one, and matches it to enum member
        ' names. "tiff" and ".tiff" both give tiff, while tif, jpe, jfif and dib give other.
        Extension = Extension.Substring(Extension.IndexOf(".") + 1).ToLower
        Select Case Extension
            Case ImageTypeEnum.bmp.ToString
                Return ImageTypeEnum.bmp
            Case ImageTypeEnum.jpeg.ToString
                Return ImageTypeEnum.jpeg
            Case ImageTypeEnum.jpg.ToString
                Return ImageTypeEnum.jpg
            Case ImageTypeEnum.png.ToString
                Return ImageTypeEnum.png
            Case ImageTypeEnum.tiff.ToString
                Return ImageTypeEnum.tiff
            Case ImageTypeEnum.gif.ToString
                Return ImageTypeEnum.gif
            Case Else
                Return ImageTypeEnum.other
        End Select
    End Function

    Private Shared Function GetReadablePixelFormat(ByVal pixelFormat As System.Drawing.Imaging.PixelFormat) As String

        Select Case pixelFormat
            Case Imaging.PixelFormat.Format24bppRgb
                Return ("24bpp RGB")
            Case Imaging.PixelFormat.Format8bppIndexed
                Return ("8bpp gray scale")
            Case Else
                Return pixelFormat.ToString
        End Select

    End Function

    ''' <summary>
    ''' Tries prefix0 up to prefix99 under startDirectory and creates the first name that does not
    ''' yet exist, returning its full path. A creation failure moves on to the next number. After
    ''' 100 tries the result is an empty string, which EnumerateRequestedFiles checks for.
    ''' </summary>
    Private Shared Function GetTempFolder(ByVal startDirectory As String, ByVal tempPrefix As String) As String
        Dim index As Integer
        Dim dirName As String
        index = 0

        While index < 100
            dirName = Path.Combine(startDirectory, tempPrefix & index)
            If Not Directory.Exists(dirName) Then
                Try
                    Directory.CreateDirectory(dirName)
                    Return dirName
                Catch

                    index = index + 1
                End Try
            Else
                index = index + 1
            End If

        End While

        Return String.Empty


    End Function

    ''' <summary>
    ''' The StringBuilder argument makes VB pick the API declaration; the buffer capacity and the
    ''' size passed both come from the DirectoryPathLength value.
    ''' </summary>
    Private Shared Function GetShortPathName(ByVal strPath As String, Optional ByVal enumDirectoryPathLength As DirectoryPathLength = DirectoryPathLength.WindowsXP) As String
        Dim result As Integer
        ' Create a StringBuilder object
        Dim objStringBuilder As New StringBuilder(enumDirectoryPathLength)

        result = GetShortPathName(strPath, objStringBuilder, enumDirectoryPathLength)

        Return objStringBuilder.ToString()
    End Function
    ''' <summary>
    ''' GetInstalledVersions uses this to turn 8.3 short names in uninstall paths into full names
    ''' before building targets.
    ''' </summary>
    Private Shared Function GetLongPathName(ByVal strPath As String, Optional ByVal enumDirectoryPathLength As DirectoryPathLength = DirectoryPathLength.WindowsXP) As String
        Dim result As Integer
        ' Create a StringBuilder object
        Dim objStringBuilder As New StringBuilder(enumDirectoryPathLength)

        result = GetLongPathName(strPath, objStringBuilder, enumDirectoryPathLength)

        Return objStringBuilder.ToString()
    End Function

#Region " Implementation and Events Section "

#Region "Public Readonly Properties"

    ''' <summary>
    ''' Returns the shared list itself, so callers see later rescans and any change they make
    ''' affects every instance.
    ''' </summary>
    Public ReadOnly Property InstalledPrograms() As ArrayList
        Get
            Return installedVersions
        End Get
    End Property

    Public ReadOnly Property BestMatchIndex As Integer
        Get
            Return autoTargetIndex
        End Get
    End Property

    ''' <summary>
    ''' The live collection; RemoveFile and folder requests in EnumerateRequestedFiles change it.
    ''' </summary>
    Public ReadOnly Property Images() As Collections.Specialized.StringCollection
        Get
            Return imagePaths
        End Get
    End Property

    Public ReadOnly Property SystemFileData() As SystemData
        Get
            Return sysFileData
        End Get
    End Property

#End Region

#Region "Private Members"

    Private WithEvents launcher As EmulatorLauncher

    Private autoSelectVersion As Boolean
    Private checkImagePath As Boolean

#End Region

#Region "Events"

    Public Event LauncherStatusUpdated(ByVal sender As EmulatorLauncher, ByVal e As StatusEventArgs)

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Passes status on to callers, giving the current launcher as the sender.
    ''' </summary>
    Public Sub OnLauncherStatusUpdated(ByVal sender As EmulatorLauncher, ByVal e As StatusEventArgs) Handles launcher.StatusUpdated
        RaiseEvent LauncherStatusUpdated(launcher, e)
    End Sub

    ''' <summary>
    ''' Turns the launcher's exit event into a status update, so callers need to handle only
    ''' LauncherStatusUpdated.
    ''' </summary>
    Private Sub OnIntellectExited(ByVal sender As Object, ByVal e As EventArgs) Handles launcher.IntellectExited
        Dim ee As New StatusEventArgs("Intellect exited.", -1, True, 0, 0)
        RaiseEvent LauncherStatusUpdated(launcher, ee)
    End Sub

#End Region

#End Region
End Class
