' Builds an emulator project in a Windows Forms window: the user drags files from a file explorer
' onto image and system-file lists, then launches the emulator against an installed software
' version. Load sets up folders, icon lists and controls, shows a splash screen and starts a
' timer. The timer tick creates the EmulatorManager, fills the version combo and adds the start
' file, so the slow work runs after the form is shown. Every add or remove goes through the
' manager, and the lists are then rebuilt from the manager's Images and SystemFileData rather than
' edited in place. The auto-select checkbox, the version combo, autoTargetIndex and target share
' version-selection state.
Imports OBVODEX.Net.Utils
Imports OBVODEX.Net.Controls
Imports OBVODEX.Net.Utils.ObvodexZip.Core
Imports System.IO
Imports System.Collections.Specialized

Public Class EmulatorManagerUI

    Public Sub New()
        ' An empty start path matches neither a file nor a folder, so InitializePaths falls back
        ' to the project directory.
        Me.New(EMAction.OpenEM, String.Empty)
    End Sub

    Public Sub New(ByVal action As EMAction, ByVal startPath As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.action = action
        ' Only stored here; startPath is resolved into a folder and an optional file by
        ' InitializePaths during Load.
        Me.startPath = startPath
    End Sub

    ''' <summary>
    ''' Its handlers only update the status bar and enable or disable the start button.
    ''' </summary>
    Private WithEvents launcher As EmulatorLauncher
    ''' <summary>
    ''' Created in InitializeEM on the first timer tick, so every method that calls em depends on
    ''' that tick having run.
    ''' </summary>
    Private WithEvents em As EmulatorManager

    'registry entries to look for to determine path, display name, and icon path
    Private Const RK_OBVODEX_INSTALLED_SOFTWARE As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"
    Private Const RKVN_PATH As String = "UninstallString"
    Private Const RKVN_NAME As String = "DisplayName"
    Private Const RKVN_ICON As String = "DisplayIcon"

    'Constants
    Private Const MYDOCSFOLDERNAME As String = "OBVODEX Emulator Manager Files"

    'Target information
    Private startPath, startFile As String
    ''' <summary>
    ''' Holds startPath as passed in; InitializePaths may move a file path into startFile and keep
    ''' only its folder in startPath.
    ''' </summary>
    Private action As EMAction
    Private target As EmulatorManagerTarget
    Private sysFileData As SystemData
    Private imagesData As ImageSequenceData
    ''' <summary>
    ''' Mirrors cbAutoSelect; when True the emulator starts without an explicit target, so the
    ''' manager chooses the version.
    ''' </summary>
    Private autoSelectVersion As Boolean = True
    ''' <summary>
    ''' AfterAddFiles and AfterRemoveItems refresh the lists only while this is True.
    ''' </summary>
    Private updatingUI As Boolean = True
    ''' <summary>
    ''' Gates the warning and exclusion message boxes.
    ''' </summary>
    Private showResults As Boolean = True

    'Paths
    Private pathProjectDirectory As String
    Private pathExamplesDirectory As String
    Private pathEMTemp As String

    'Supported file types
    Private supportedFileTypes As New StringCollection
    Private supportedImageFileTypes As New StringCollection
    Private supportedSystemFileTypes As New StringCollection

    'Installed EM Targets
    Private installedVersions As New ArrayList

    'Requested files
    Private requestedFiles As New StringCollection
    ''' <summary>
    ''' Last snapshot of em.Images; the list view and the film strip are both built from it.
    ''' </summary>
    Private imagePaths As New StringCollection

    'Temp folders
    Private tempFolders As New SortedList

    'Decompressed Files
    Private decompressedFiles As New StringCollection
    Private decompressedFilesCollection As New Collection

    'User interface
    Private splash As SplashScreen

    'Other
    Private autoTargetIndex As Integer = -1

    'Initialization
    Private Sub InitializePaths()
        ' If creating a folder fails, its path becomes the empty string.
        pathProjectDirectory = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), MYDOCSFOLDERNAME)
        If Not Directory.Exists(pathProjectDirectory) Then
            Try
                Directory.CreateDirectory(pathProjectDirectory)
            Catch
                pathProjectDirectory = String.Empty
            End Try
        End If
        FileExplorer1.ProjectPath = pathProjectDirectory

        ' Built from the Personal folder again rather than from pathProjectDirectory, so it is
        ' still tried after pathProjectDirectory was emptied. CreateDirectory also creates the
        ' missing parent.
        pathExamplesDirectory = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), MYDOCSFOLDERNAME), "Examples")
        If Not Directory.Exists(pathExamplesDirectory) Then
            Try
                Directory.CreateDirectory(pathExamplesDirectory)
            Catch
                pathExamplesDirectory = String.Empty
            End Try
        End If

        ' For an existing file such as C:\x\a.jpg, startFile becomes C:\x\a.jpg and startPath
        ' becomes C:\x. A path that is neither file nor folder is replaced by the project
        ' directory, and startFile stays unset.
        If File.Exists(startPath) Then
            startFile = startPath
            startPath = Path.GetDirectoryName(startPath)
        ElseIf Not Directory.Exists(startPath) Then
            startPath = pathProjectDirectory
        End If
        FileExplorer1.Directory = startPath
    End Sub

    Private Sub InitializeImageLists()
        If Not ShImageList.Initialized Then
            ShImageList.Initialize()
        End If
        ' Both list views get the shell's small and large icon lists, so the ImageIndex values
        ' from GetShIconIndex resolve to shell icons.
        ShImageList.SetLVImageList(lvSystemFile.Handle, SHGFI_SizeEnum.SHGFI_SMALLICON)
        ShImageList.SetLVImageList(lvSystemFile.Handle, SHGFI_SizeEnum.SHGFI_LARGEICON)
        ShImageList.SetLVImageList(lvImages.Handle, SHGFI_SizeEnum.SHGFI_SMALLICON)
        ShImageList.SetLVImageList(lvImages.Handle, SHGFI_SizeEnum.SHGFI_LARGEICON)
        ' The shared small-icon list must be handed to ShComboBox before
        ' PopulateInstalledVersions adds items, which happens later in the timer tick.
        ShComboBox.hImageList = ShImageList.GetShImageListHandle(SHGFI_SizeEnum.SHGFI_SMALLICON)
    End Sub

    ''' <summary>
    ''' Must run before InitializeProject, because RequestAddFiles calls em and best-match lookup
    ''' needs installedVersions filled.
    ''' </summary>
    Private Sub InitializeEM()
        em = New EmulatorManager
        installedVersions = em.InstalledPrograms
        PopulateInstalledVersions()
    End Sub

    Private Sub InitializeUI()
        ' The embedded resource name must match exactly, or the stream is Nothing and the Icon
        ' constructor fails.
        Icon = New System.Drawing.Icon(System.Reflection.Assembly.GetCallingAssembly().GetManifestResourceStream("OBVODEX.Net.Applications.icon.ico"))
        ' Filter entries alternate description|pattern; the first pair, all compatible files, is
        ' the default.
        FileExplorer1.FileTypeFilter = "All compatible files ()|*.dvtzip;*.dvtisys;*.jpg;*.jpeg;*.bmp;*.dib;*.jpe;*.jfif;*.png;*.tif;*.tiff;*.gif;*.dvtiprod|All image files  (*.jpg, *.jpeg, *.bmp,*.dib,*.jpe,*.jfif,*.png,*.tif,*.tiff,*.gif)|*.jpg;*.jpeg;*.bmp;*.dib;*.jpe;*.jfif;*.png;*.tif;*.tiff;*.gif|Intellect projects (*.dvtzip)|*.dvtzip|Intellect system files  (*.dvtisys, *.dvtiprod)|*.dvtisys;*.dvtiprod|JPEG  (*.jpg, *.jpeg, *.jpe, *.jfif)|*.jpg;*.jpeg;*.jpe;*.jfif|Bitmap  (*.bmp)|*.bmp|Portable network graphics  (*.png)|*.png|Tagged image file  (*.tif, *.tiff)|*.tif;*.tiff|Graphic interchange format  (*.gif)|*.gif|All files  (*.*)|*.*"
        cbAutoSelect.Checked = True

        Dim recycleImage As Bitmap = CType(pbRecycle.Image, Bitmap)
        ' White pixels become transparent; AllowDrop is needed for the recycle bin's DragEnter and
        ' DragDrop to fire.
        recycleImage.MakeTransparent(Color.White)
        pbRecycle.Image = recycleImage
        pbRecycle.AllowDrop = True

        sbBottom.BackColor = Color.FromArgb(255, 0, 0)

        With tt1
            .SetToolTip(pbRecycle, "Drag and drop files here to remove them from the project")
            .SetToolTip(btnStartEmulator, "Click here to launch the emulator.  Make sure you've added files to this project first.")
            .SetToolTip(cbAutoSelect, "Enables auto-selection of the software version to use with the selected system file")
            .SetToolTip(lvImages, "Drag and drop images to here to include them in this project.")
            .SetToolTip(lvSystemFile, "Drag and drop system or product files here to include them in this project.")
            .SetToolTip(FileExplorer1, "Drag images from here to add them to this project.")
        End With
    End Sub

    ''' <summary>
    ''' Sends the start file through the same add path as a drop, so exclusions are reported the
    ''' same way.
    ''' </summary>
    Private Sub InitializeProject()
        requestedFiles.Clear()
        requestedFiles.Add(startFile)
        AfterAddFiles(RequestAddFiles())
    End Sub

    'Event handlers
    Private Sub EmulatorManagerUI_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The splash is shown before the quick setup, and the manager's heavier setup is deferred
        ' to the timer.
        updatingUI = True

        splash = New SplashScreen(-1, 1000)
        splash.Show()

        InitializePaths()
        InitializeImageLists()
        InitializeUI()

        ' The tick runs after Load returns, once the message loop is running.
        timerLoadDelay.Start()
    End Sub

    Private Sub EmulatorManagerUI_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Removes the working folder recorded under "base" when the window closes.
        DeleteTempFolder()
    End Sub

    Private Sub EmulatorManagerUI_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The sizing grip is hidden while maximized, since the window cannot be resized then.
        If WindowState = FormWindowState.Maximized Then
            sbBottom.SizingGrip = False
        Else
            sbBottom.SizingGrip = True
        End If
    End Sub

    Private Sub FileExplorer1_FileExplorerItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles FileExplorer1.FileExplorerItemDrag
        Dim listview As DirectoryListView
        Try
            ' DirectCast throws for any other sender type; the catch abandons the drag.
            listview = DirectCast(sender, DirectoryListView)
        Catch
            'sender did not return a directorylistview, do not continue
            Exit Sub
        End Try
        ' Carries the DirectoryListViewItem itself with a Copy effect, which is the format
        ' ListViewTarget_DragEnter accepts.
        listview.DoDragDrop(e.Item, DragDropEffects.Copy)
    End Sub

    Private Sub FileExplorer1_FileExplorerDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles FileExplorer1.FileExplorerDragEnter
        ' The explorer refuses every drop, so items dragged out of the project lists cannot land
        ' back on it.
        e.Effect = DragDropEffects.None
    End Sub

    Private Sub pbRecycle_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pbRecycle.DragEnter
        'Accept only listviewitems
        If e.Data.GetDataPresent("System.Windows.Forms.ListViewItem", False) = True Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Private Sub pbRecycle_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles pbRecycle.DragDrop
        If e.Data.GetDataPresent("System.Windows.Forms.ListViewItem", False) = True Then
            ' Removes the current selection in both project lists, not only the item that was
            ' dragged.
            RemoveItems()
        End If
    End Sub

    Private Sub lvSystemFile_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvSystemFile.ItemDrag
        ' Move matches the effect the recycle bin accepts.
        lvSystemFile.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub lvImages_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lvImages.ItemDrag
        lvImages.DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub ListViewTarget_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvImages.DragEnter, lvSystemFile.DragEnter
        'Accept only DirectoryListViewItems
        If e.Data.GetDataPresent("OBVODEX.Net.Controls.DirectoryListViewItem", False) = True Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub ListViewTarget_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvImages.DragDrop, lvSystemFile.DragDrop
        If e.Data.GetDataPresent("OBVODEX.Net.Controls.DirectoryListViewItem", False) = True Then
            ' Both lists share this handler, so the drop target does not decide a file's kind; the
            ' manager sorts files into images or the system file. All selected explorer items are
            ' added, not just the dragged one.
            requestedFiles.Clear()
            Dim selItem As DirectoryListViewItem
            For Each selItem In FileExplorer1.ListView.SelectedItems
                requestedFiles.Add(selItem.FullPath)
            Next
            Cursor.Current = Cursors.WaitCursor
            AfterAddFiles(RequestAddFiles())
            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Sub timerLoadDelay_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerLoadDelay.Tick
        ' Stopped first so the deferred setup runs exactly once.
        timerLoadDelay.Stop()

        InitializeEM()
        InitializeProject()

        splash.Close()
    End Sub

    Private Sub btnStartEmulator_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStartEmulator.Click
        ' With auto-select off, target is whatever SetTarget last stored from the combo.
        If autoSelectVersion = True Then
            em.StartEmulator()
        Else
            em.StartEmulator(target)
        End If
    End Sub

    Private Sub cbAutoSelect_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbAutoSelect.CheckedChanged
        ' The version combo is visible only while auto-select is off.
        shcbInstalledVersions.Visible = Not cbAutoSelect.Checked
        autoSelectVersion = cbAutoSelect.Checked

        'Only try to select a version if autoselectVersion is true
        If cbAutoSelect.Checked And installedVersions.Count > 0 And sysFileData.Valid Then
            If autoTargetIndex = -1 Then
                If showResults Then
                    MsgBox("A compatible version of " & sysFileData.SoftwareName & " could not be found." & vbNewLine & vbNewLine & _
                            "Suggestions" & vbNewLine & _
                            "1)  Install a compatible version of " & sysFileData.SoftwareName & vbNewLine & vbNewLine & _
                            "2)  Select a version to try from the list of installed versions." & vbNewLine & _
                            "    Warning!  Loading a system file into an incompatible software verision" & vbNewLine & _
                            "              can cause corruption of the system file.", _
                            MsgBoxStyle.Exclamation)
                End If

                ' Unchecking re-enters this handler; in that nested run the condition is False, so
                ' only visibility and the flag change.
                cbAutoSelect.Checked = False
                autoSelectVersion = False

                If installedVersions.Count > 0 Then
                    ' Falls back to the first installed version; setting SelectedIndex also fires
                    ' SelectedIndexChanged, which calls SetTarget again with the same index.
                    shcbInstalledVersions.SelectedIndex = 0
                    SetTarget(0)
                End If
            Else
                ' Picks the manager's best match; the combo change that follows repeats SetTarget
                ' with the same index.
                SetTarget(autoTargetIndex)
                shcbInstalledVersions.SelectedIndex = autoTargetIndex
            End If
        End If

    End Sub

    Private Sub FileExplorer1_FileExplorerItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles FileExplorer1.FileExplorerItemActivate
        'pass selected files to EM
        If Not chkFileDoubleClick.Checked Then
            requestedFiles.Clear()
            Dim selItem As DirectoryListViewItem
            For Each selItem In FileExplorer1.ListView.SelectedItems
                requestedFiles.Add(selItem.FullPath)
            Next
            Cursor.Current = Cursors.WaitCursor
            AfterAddFiles(RequestAddFiles())
            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Sub shcbInstalledVersions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles shcbInstalledVersions.SelectedIndexChanged
        SetTarget(shcbInstalledVersions.SelectedIndex)
    End Sub

    Private Sub lvSystemFile_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles lvSystemFile.Layout
        'Adjust system file row height based on total width of columns
        'Actual width of control is width of control minus 4
        'This resizing logic can change as more system file types are introduced
        If chName.Width + chVersion.Width + chCamera.Width > lvSystemFile.Width - 4 Then
            lvSystemFile.Height = 64
        Else
            lvSystemFile.Height = 46
        End If
    End Sub

    Private Sub FilmStrip1_ImageClicked(ByVal sender As Object, ByVal e As OBVODEX.Net.Controls.FilmStripEventArgs) Handles FilmStrip1.ImageClicked
        ' Relies on the strip and lvImages holding the same images in the same order, so the strip
        ' index selects the matching row.
        lvImages.Select()

        'Deselect all items
        lvImages.SelectedItems.Clear()

        'Select the film strip's item
        lvImages.Items(e.Index).Selected = True
    End Sub

    Private Sub FilmStrip1_ImageDoubleClicked(ByVal sender As Object, ByVal e As OBVODEX.Net.Controls.FilmStripEventArgs) Handles FilmStrip1.ImageDoubleClicked
        ' Tag holds the full file path; Process.Start opens it with its shell handler, and any
        ' failure is ignored.
        Dim path As String = lvImages.Items(e.Index).Tag
        Try
            Process.Start(path)
        Catch
            'DO NOTHING
        End Try
    End Sub

    Private Sub lvImages_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvImages.ItemActivate
        ' ItemActivate fires with at least one item selected; only the first one is opened.
        Dim path As String = lvImages.SelectedItems(0).Tag
        Try
            Process.Start(path)
        Catch
            'DO NOTHING
        End Try
    End Sub

    Private Sub lvSystemFile_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvSystemFile.ItemActivate
        Dim path As String = lvSystemFile.SelectedItems(0).Tag
        Try
            Process.Start(path)
        Catch
            'DO NOTHING
        End Try
    End Sub

    'Methods
    Private Function PopulateInstalledVersions()
        ' Adds one combo item per installed target, in list order, showing its product version and
        ' the shell icon of its executable.
        Dim target As EmulatorManagerTarget
        For Each target In installedVersions
            Dim item As New ShComboBoxItem(target.IntellectVersionInfo.ProductVersion, ShImageList.GetShIconIndex(target.IntellectPath))
            shcbInstalledVersions.Items.Add(item)
        Next
    End Function

    Private Function GetSystemData(ByVal path As String) As SystemData
        ' Delegates to the shared EmulatorManager lookup.
        Return EmulatorManager.GetSystemData(path)
    End Function

    Private Function GetTargetIndex(ByVal sysData As SystemData) As Integer
        ' Returns the position in installedVersions of the best match for the system data.
        Return EmulatorManager.GetBestMatchIndex(sysData, installedVersions)
    End Function

    Private Sub SetTarget(ByVal index As Integer)
        ' A negative index, such as -1 when nothing is selected, leaves the previous target in
        ' place.
        If index >= 0 Then
            target = CType(installedVersions(index), EmulatorManagerTarget)
        End If
    End Sub

    Private Function SetFullVersionNames(ByVal sysData As SystemData) As SystemData
        'Create full software version name
        Dim softwareBuildPMajor, softwareBuildPMinor, softwareBuildBuildNum As String
        Dim firmwareBuildPMajor, firmwareBuildPMinor, firmwareBuildBuildNum As String
        Dim nameParts() As String

        'Set full names
        With sysData
            ' Both versions must have at least eight characters: two for major, two for minor and
            ' four for build. A shorter string makes Substring throw ArgumentOutOfRangeException.
            Dim sv As String = .SoftwareVersion, fv As String = .FirmwareVersion
            softwareBuildPMajor = sv.Substring(0, 2).TrimStart("0"c)
            softwareBuildPMinor = sv.Substring(2, 2).TrimStart("0"c)
            softwareBuildBuildNum = sv.Substring(4, 4).TrimStart("0"c)
            ' TrimStart turns an all-zero field into an empty string; these lines restore it as
            ' "0". Example: "01020034" gives 1.2.34 and "00000000" gives 0.0.0.
            If softwareBuildPMajor.Length = 0 Then softwareBuildPMajor = "0"
            If softwareBuildPMinor.Length = 0 Then softwareBuildPMinor = "0"
            If softwareBuildBuildNum.Length = 0 Then softwareBuildBuildNum = "0"
            nameParts = New String() {.SoftwareName, " ", softwareBuildPMajor, ".", softwareBuildPMinor, _
                                    ".", softwareBuildBuildNum}
            .FullSoftwareVersionName = String.Concat(nameParts)

            firmwareBuildPMajor = fv.Substring(0, 2).TrimStart("0"c)
            firmwareBuildPMinor = fv.Substring(2, 2).TrimStart("0"c)
            firmwareBuildBuildNum = fv.Substring(4, 4).TrimStart("0"c)
            If firmwareBuildPMajor.Length = 0 Then firmwareBuildPMajor = "0"
            If firmwareBuildPMinor.Length = 0 Then firmwareBuildPMinor = "0"
            If firmwareBuildBuildNum.Length = 0 Then firmwareBuildBuildNum = "0"
            ' The firmware name also starts with SoftwareName, followed by the firmware numbers.
            nameParts = New String() {.SoftwareName, " ", firmwareBuildPMajor, ".", firmwareBuildPMinor, _
                                    ".", firmwareBuildBuildNum}
            .FullFirmwareVersionName = String.Concat(nameParts)

        End With
        Return sysData
    End Function

    Private Function RequestAddFiles() As StringCollection
        ' Returns the paths the manager refused; accepted files become visible through em.Images
        ' and em.SystemFileData.
        Return em.RequestAddFiles(requestedFiles)
    End Function

    Private Function AfterAddFiles(ByVal excludedFiles As StringCollection)
        If updatingUI Then
            ' Both lists are rebuilt from the manager's state, not from the requested paths.
            UpdateImagesInUI()
            UpdateSystemFilesInUI()

            'Show results to user
            If showResults AndAlso excludedFiles.Count > 0 Then
                ' Example: two refused files give "2 files were excluded.", each path on its own
                ' line, then the list of causes.
                Dim message As String = excludedFiles.Count.ToString & " files were excluded." + vbNewLine + vbNewLine
                Dim excludedFile As String
                For Each excludedFile In excludedFiles
                    message += excludedFile & vbNewLine
                Next excludedFile
                message += _
                    vbNewLine & "Causes:" & vbNewLine & _
                    "-Multiple system files cannot be added." & vbNewLine & _
                    "-File type not supported." & vbNewLine & _
                    "-Error reading file, it may be corrupted."
                MsgBox(message, MsgBoxStyle.OkOnly, "Files Excluded")
            End If
        End If
    End Function

    Private Sub UpdateImagesInUI()
        ' Takes the snapshot first, because the list view and the film strip both read imagePaths.
        imagePaths = em.Images
        UpdateImagesListView()
        'Update the film strip if enabled
        If chkFilmStrip.Checked Then UpdateFilmStrip()
    End Sub

    Private Sub UpdateImagesListView()
        ' BeginUpdate and EndUpdate keep the list from redrawing for each added row.
        lvImages.BeginUpdate()
        lvImages.Items.Clear()
        Dim path As String, name As String, img As Image
        For Each path In imagePaths
            ' Each image is loaded only to read its size and pixel format, and is disposed at the
            ' end of the loop to release the file.
            img = Image.FromFile(path)
            name = System.IO.Path.GetFileName(path)
            Dim item As New ListViewItem(name)
            item.Tag = path
            item.ImageIndex = ShImageList.GetShIconIndex(path)
            ' Example: "Photo.JPG" gives "jpg", which maps to ImageTypeEnum.jpg.
            item.SubItems.Add(Me.GetImageTypeEnum(System.IO.Path.GetExtension(name).TrimStart("."c).ToLower).ToString)
            item.SubItems.Add(img.Width.ToString & " x " & img.Height.ToString)
            item.SubItems.Add(GetReadablePixelFormat(img.PixelFormat))

            lvImages.Items.Add(item)
            img.Dispose()
        Next path
        lvImages.EndUpdate()
    End Sub

    ''' <summary>
    ''' Counts removals across calls; it is reset after each forced collection.
    ''' </summary>
    Private removedImageCount As Integer
    Private Sub UpdateFilmStrip()
        Dim item As FilmStripImage
        'Clean out items that no longer exist
        Dim recycleItems As New ArrayList
        ' Stale items are collected first, because removing from a collection while enumerating it
        ' throws.
        For Each item In FilmStrip1.Images
            If Not imagePaths.Contains(CType(item.Tag, String)) Then recycleItems.Add(item)
        Next item
        For Each item In recycleItems
            FilmStrip1.Images.Remove(item)
            removedImageCount += 1
        Next item

        Dim path As String, isNew As Boolean
        For Each path In imagePaths
            ' Stays True only when no strip image has this path; only then is a new image
            ' appended, so existing images are not reloaded.
            isNew = True
            For Each item In FilmStrip1.Images
                If item.Tag.Equals(path) Then
                    isNew = False
                    Exit For
                End If
            Next item
            If isNew Then
                ' Only paths with no strip image yet are loaded, so images already in the strip
                ' are not reloaded.
                item = New FilmStripImage(Image.FromFile(path))
                item.Tag = path
                FilmStrip1.Images.Add(item)
            End If
        Next path
        ' After ten or more removals a collection is forced, so bitmaps dropped from the strip are
        ' reclaimed sooner.
        If removedImageCount >= 10 Then
            GC.Collect()
            removedImageCount = 0
        End If
    End Sub

    Private Sub UpdateSystemFilesInUI()
        ' Replaced from the manager each time; UpdateSystemFileListView and
        ' cbAutoSelect_CheckedChanged read this copy.
        sysFileData = em.SystemFileData
        UpdateSystemFileListView()
    End Sub

    Private Sub UpdateSystemFileListView()
        ' At most one system file is listed; an invalid SystemData leaves the list empty.
        lvSystemFile.Items.Clear()
        If sysFileData.Valid Then
            Dim path As String = sysFileData.SystemFilePath
            Dim name As String = System.IO.Path.GetFileName(path)

            autoTargetIndex = em.BestMatchIndex
            ' Selecting the best match fires the combo handler, which sets target. With no match
            ' and auto-select on, the first version is chosen and auto-select is turned off
            ' without the warning cbAutoSelect_CheckedChanged would show.
            If autoSelectVersion Then
                If autoTargetIndex <> -1 Then
                    shcbInstalledVersions.SelectedIndex = autoTargetIndex
                Else
                    If installedVersions.Count > 0 Then
                        shcbInstalledVersions.SelectedIndex = 0
                    End If
                    autoSelectVersion = False
                    cbAutoSelect.Checked = False
                End If
            End If

            Dim item As New ListViewItem(name)
            item.Tag = path
            item.ImageIndex = ShImageList.GetShIconIndex(path)
            item.SubItems.Add(sysFileData.FullSoftwareVersionName)
            item.SubItems.Add(sysFileData.SystemType)

            lvSystemFile.Items.Add(item)
        End If
    End Sub

    Private Sub RemoveItems()
        Dim itemSel As ListViewItem
        For Each itemSel In lvImages.SelectedItems
            ' Each row's Tag is the full path the manager knows the file by.
            em.RemoveFile(itemSel.Tag)
        Next itemSel

        For Each itemSel In lvSystemFile.SelectedItems
            em.RemoveFile(itemSel.Tag)
        Next itemSel

        ' The lists are rebuilt from the manager, not by removing rows directly.
        AfterRemoveItems()
    End Sub

    Private Sub AfterRemoveItems()
        'Called when images are deleted
        If updatingUI Then
            UpdateImagesInUI()
            UpdateSystemFilesInUI()
        End If
    End Sub

    Private Function GetImageTypeEnum(ByVal Extension As String) As ImageTypeEnum
        ' The text after the first dot is kept; with no dot, IndexOf returns -1 and the whole
        ' string is kept. Only the listed names match, so "tif" or "jpe" map to other.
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

    Private Function GetReadablePixelFormat(ByVal pixelFormat As System.Drawing.Imaging.PixelFormat) As String
        ' Only two formats get custom labels; others use the enum name.
        Select Case pixelFormat
            Case Imaging.PixelFormat.Format24bppRgb
                Return "24bpp RGB"
            Case Imaging.PixelFormat.Format8bppIndexed
                Return "8bpp gray scale"
            Case Else
                Return pixelFormat.ToString()
        End Select
    End Function

    Private Sub SetOpacity(ByVal percent As Integer)
        'Opacity grows from 50% to 100% depending upon drag position
        Dim range As Integer = 50
        Dim base As Integer = 50

        ' Maps 0 to 100 percent onto an opacity of 0.5 to 1.0; for example 50 gives (0.5 × 50 +
        ' 50) / 100 = 0.75.
        Me.Opacity = (((percent / 100) * range) + base) / 100

    End Sub

    Private Function GetTempFolder(ByVal startDirectory As String, ByVal tempPrefix As String) As String
        Dim i As Integer = 0
        Dim tmpPath As String
        ' Tries prefix0 through prefix99 and returns the first folder it creates; returns an empty
        ' string if all hundred already exist or fail.
        Do While i < 100
            tmpPath = System.IO.Path.Combine(startDirectory, tempPrefix & i)
            If Not Directory.Exists(tmpPath) Then
                Try
                    Directory.CreateDirectory(tmpPath)
                    Return tmpPath
                Catch
                    i += 1
                End Try
            Else
                i += 1
            End If
        Loop
        Return String.Empty
    End Function

    Private Sub DeleteTempFolder()
        Try
            ' Deletes recursively; any failure, including no "base" entry, is ignored so closing
            ' is never blocked.
            Directory.Delete(tempFolders("base"), True)
        Catch
            'IGNORE
        End Try
    End Sub

    Private Sub ProcessDecompressedFile(ByVal sender As Object, ByVal e As ScanEventArgs)
        ' Entry names may use '/', so they are turned into the platform separator before being
        ' stored.
        decompressedFiles.Add(e.Name.Replace(Path.AltDirectorySeparatorChar, Path.DirectorySeparatorChar))
    End Sub

    Private Sub chkFileDoubleClick_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFileDoubleClick.CheckedChanged
        ' When True, activating an explorer item opens the file, and
        ' FileExplorer1_FileExplorerItemActivate skips adding it.
        FileExplorer1.LaunchOnItemActivate = chkFileDoubleClick.Checked
    End Sub

    Private Sub launcher_IntellectStarted(ByVal sender As Object, ByVal e As System.EventArgs) Handles launcher.IntellectStarted
        StatusBarPanel2.Text = "Intellect has been started..."
        ' The start button stays disabled while the launched program runs, so a second launch
        ' cannot start from here.
        btnStartEmulator.Enabled = False
    End Sub

    Private Sub launcher_IntellectExited(ByVal sender As Object, ByVal e As System.EventArgs) Handles launcher.IntellectExited
        StatusBarPanel2.Text = "intellect has exited..."
        btnStartEmulator.Enabled = True
    End Sub

    Private Sub em_LauncherStatusUpdated(ByVal sender As EmulatorLauncher, ByVal e As StatusEventArgs) Handles em.LauncherStatusUpdated
        ' Forwards the manager's launcher status text to the status bar.
        StatusBarPanel2.Text = e.StatusString
    End Sub
End Class
