Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports OBVODEX.Net.Utils
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports Scripting
Imports System.IO
Imports System.Timers

''' <summary>
''' A ListView that lists one folder's contents or, under the pseudo-path "MyComputer", the
''' drives. Its four headers switch text between the folder and drive layouts.
''' </summary>
Public Class DirectoryListView
   Inherits ListView

   Public Enum IconSizeEnum
      SmallIcon = 0
      LargeIcon = 1
   End Enum

   Private WithEvents watcher As FileSystemWatcher

   Public Event DirectoryChanged As DirectoryChangedEventHandler
   Private WithEvents fileSystemTimer As System.Timers.Timer
   Public Event FileCreated As FileCreatedEventHandler
   Public Event FileDeleted As FileDeletedEventHandler
   Public Event FileRenamed As FileRenamedEventHandler
   Public Event HistoryChanged As HistoryChangedEventHandler

   Private _currentDirectory As String
   Private _fileTypes As StringCollection
   Private _history As HistoryList
   Private _launchOnItemActivate As Boolean
   Private _refreshing As Boolean
   Private _newFolder As Boolean
   Private _newFolderPath As String
   Private _ownerHandleWatch As Object
#Region " View-dependent variables "
   Private _columnsView As DirectoryListViewItem.FSOType
   Private COL_0_BACKCOLOR As Color
#End Region

   'The four columns displayed in a DirectoryListView control.
   Private chName As ColumnHeader
   Private chType As ColumnHeader
   Private chSize As ColumnHeader
   Private chFree As ColumnHeader

   'holds the time of the last FileCreated, Deleted or Renamed
   Private _dateTime As DateTime
   Private Const TO_KB As Long = 1024
   Private Const TO_MB As Long = 1024 * 1024
   ''' <summary>
   ''' The product is 1,073,741,824, which still fits in Integer.
   ''' </summary>
   Private Const TO_GB As Long = 1024 * 1024 * 1024

#Region " Constructor/Destructor "
   Public Sub New()
      Me.InitializeUI()
      Me.InitializeVariables()
   End Sub

   Private Sub InitializeUI()
      chName = New ColumnHeader
      chType = New ColumnHeader
      chSize = New ColumnHeader
      chFree = New ColumnHeader

      chName.Text = "Name"
      chName.Width = 150
      chName.TextAlign = HorizontalAlignment.Left

      chType.Text = "Type"
      chType.Width = 100
      chType.TextAlign = HorizontalAlignment.Left

      chSize.Text = "Total Size"
      chSize.Width = 100
      chSize.TextAlign = HorizontalAlignment.Right

      chFree.Text = "Free Space"
      chFree.Width = 100
      chFree.TextAlign = HorizontalAlignment.Right

      Me.Columns.AddRange(New ColumnHeader() {chName, chType, chSize, chFree})
      Me.FullRowSelect = False
      Me.LabelEdit = True

   End Sub

   Private Sub InitializeVariables()
      'Initialize all the variables associated with the DirectoryListView control.
      _history = New HistoryList
      _fileTypes = New StringCollection
      watcher = New FileSystemWatcher
      _dateTime = New DateTime
      ' Polling interval in milliseconds for WaitOnFileSystemIdle. The timer starts only when a
      ' change arrives.
      fileSystemTimer = New System.Timers.Timer(50)
      ' Their events refresh the items, so they are raised on the control's own thread.
      watcher.SynchronizingObject = Me
      fileSystemTimer.SynchronizingObject = Me

      ' Shows all files until FileTypes is set.
      _fileTypes.Add("*.*")

      If Not ShImageList.Initialized Then ShImageList.Initialize()
      ' Reading Handle creates the native window inside the constructor. The shell image lists
      ' are attached to that handle, not through the managed image list properties.
      ShImageList.SetLVImageList(Me.Handle, SHGFI_SizeEnum.SHGFI_LARGEICON)
      ShImageList.SetLVImageList(Me.Handle, SHGFI_SizeEnum.SHGFI_SMALLICON)

      _currentDirectory = String.Empty
      COL_0_BACKCOLOR = Color.FromArgb(247, 247, 247)

      ' Watching stays off, with an empty Path, until a directory is opened and WatchFileSystem
      ' is enabled.
      watcher.EnableRaisingEvents = False
      watcher.Filter = String.Empty
      watcher.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.DirectoryName Or NotifyFilters.Size Or NotifyFilters.LastAccess
      watcher.IncludeSubdirectories = False
      watcher.Path = String.Empty

      _dateTime = DateTime.Now
   End Sub

   ''' <summary>
   ''' The watcher and its timer go with the control, so no refresh reaches it once it is gone.
   ''' </summary>
   Protected Overrides Sub Dispose(ByVal disposing As Boolean)
      If disposing Then
         watcher.Dispose()
         fileSystemTimer.Dispose()
      End If
      MyBase.Dispose(disposing)
   End Sub

#End Region

#Region " Public Methods "

   'Description:  Opens a folder or drive, or launches the selected files when allowed.
   Protected Overrides Sub OnItemActivate(ByVal args As EventArgs)
      MyBase.OnItemActivate(args)
      ' Tag is "dir", "drive" or "file", as set in AddDirectories, AddDrives and AddFiles.
      ' Anything other than the first two is treated as a file.
      Select Case SelectedItems(0).Tag
         Case "dir"
            DirectoryNew(Path.Combine(CurrentDirectory, SelectedItems(0).Text))
         Case "drive"
            Dim drivePath As String = SelectedItems(0).Text
            ' AddDrives labels drive items as "ShareName  (X:\)", and the root is read back
            ' between the last "(" and the last ")". For "Data  (D:\)" these sit at 6 and 10,
            ' so length is 3 and the result is "D:\".
            Dim length As Integer = drivePath.LastIndexOf(")") - drivePath.LastIndexOf("(") - 1
            drivePath = drivePath.Substring(drivePath.LastIndexOf("(") + 1, length)
            DirectoryNew(drivePath)
         Case Else
            If _launchOnItemActivate Then
               ' Each item is launched in its own Try so that one failure does not stop the
               ' rest.
               For Each item As DirectoryListViewItem In SelectedItems
                  Try
                     LaunchAssociatedApplication(item)
                  Catch
                  End Try
               Next
            End If
      End Select
   End Sub

   'Description:  Changes the current directory to the one specified in 'path'.
   Private Function SetDirectory(ByVal directoryPath As String) As Boolean
      Dim flag As Boolean = False
      If directoryPath Is Nothing OrElse directoryPath.Equals(String.Empty) Then Return False
      ' Reopening the current directory is refused unless DirectoryRefresh has set _refreshing.
      ' So DirectoryNew to the same path adds no history and raises no event.
      If directoryPath.Equals(CurrentDirectory) And Not _refreshing Then Return False
      Try
         If Directory.Exists(directoryPath) Then
            _currentDirectory = directoryPath
            ' Headers are switched before items are added so that sub-items land under matching
            ' columns.
            ColumnsView = DirectoryListViewItem.FSOType.Folder
            Items.Clear()
            AddDirectories()
            AddFiles()
            flag = True
         Else
            ' "MyComputer" is a pseudo-path that is checked only after Directory.Exists fails.
            ' It lists drives instead of folder contents.
            If directoryPath = "MyComputer" Then
               _currentDirectory = directoryPath
               ColumnsView = DirectoryListViewItem.FSOType.Drive
               Items.Clear()
               AddDrives()
               flag = True
            End If
         End If
      Catch
      End Try
      Return (flag)
   End Function

   'Description:  Moves to the specified directory, adding that directory to the history.
   Public Sub DirectoryNew(ByVal path As String)
      ' Captured before SetDirectory overwrites _currentDirectory. Only the directory being
      ' left is pushed, only when the move succeeds, and never on the first navigation, when
      ' the previous value is empty.
      Dim previousDirectory As String = CurrentDirectory
      If SetDirectory(path) Then
         OnDirectoryChanged()
         If Not previousDirectory Is Nothing And Not String.Compare(previousDirectory, String.Empty) = 0 Then
            _history.AddItem(previousDirectory)
            OnHistoryChanged()
         End If
      End If
   End Sub

   'Description:  Moves back one level in the directory history.
   Public Sub DirectoryBack()
      ' Back pops the previous directory through SetDirectory rather than DirectoryNew, so the
      ' directory being left is not pushed and there is no forward history. A slot holding
      ' Nothing or String.Empty means there is nothing further back.
      Dim dir As String = _history.PeekCurrentItem()
      If Not dir Is Nothing And Not String.Compare(dir, String.Empty) = 0 Then
         If SetDirectory(_history.RemoveCurrentItem()) Then OnDirectoryChanged()
         OnHistoryChanged()
      End If
   End Sub

   'Description:  Moves up a level, both in the history and in the actual filesystem.
   Public Sub DirectoryUp()
      ' At a drive root such as "C:\" the root equals the path, so Up goes to the drive list.
      ' From "C:\Users\Docs" it goes to "C:\Users". From "MyComputer" the parent name is empty
      ' and SetDirectory refuses it, so nothing happens.
      If Not String.Compare(System.IO.Path.GetPathRoot(Me.CurrentDirectory), Me.CurrentDirectory) = 0 Then
         Me.DirectoryNew(System.IO.Path.GetDirectoryName(Me.CurrentDirectory))
      Else
         Me.DirectoryNew("MyComputer")
      End If
   End Sub

   'Description:  Selects a history item, discarding the ones after it.
   Public Sub DirectoryHistoryJump(ByVal index As Integer)
      ' index must be a slot position from 0 to capacity minus 1, such as a value from
      ' GetCurrentIndex. Entries above it are popped and discarded. The entry at index is then
      ' popped and opened, so it leaves the history too.
      While index <> _history.GetCurrentIndex()
         _history.RemoveCurrentItem()
      End While
      If SetDirectory(_history.RemoveCurrentItem()) Then OnDirectoryChanged()
      OnHistoryChanged()
   End Sub

   'Description:  Refreshes the current directory.
   Public Sub DirectoryRefresh()
      ' _refreshing bypasses the same-path check in SetDirectory. A refresh raises no
      ' DirectoryChanged and adds no history.
      _refreshing = True
      SetDirectory(CurrentDirectory)
      _refreshing = False
   End Sub

   'Description:  if possible, launches the item with its associated application.
   Public Sub LaunchAssociatedApplication(ByVal item As DirectoryListViewItem)
      ' Process.Start opens a file path with its associated program. Any failure is ignored.
      Try
         System.Diagnostics.Process.Start(item.FullPath)
      Catch
      End Try
   End Sub


   Public Function CreateFolder() As String
      'Assists the application in creating new folders.  Turns off views from listening to the
      '   events, to avoid multiple notifications and meet listview item label creation "behavior".
      'Don't let the created folder automatically refresh the folder.  Needed because
      '   the label won't edit if the item is scheduled to be refreshed.
      Dim bInitialWatchFileState As Boolean = WatchFileSystem
      WatchFileSystem = False

      Dim s As String = GetTempFolder(CurrentDirectory, "New Folder")
      ' GetTempFolder has already created the folder, so the CreateDirectory below finds it and
      ' does nothing. When all 100 names are taken, s is String.Empty, CreateDirectory throws,
      ' and String.Empty is returned.
      _newFolder = False

      Try
         Directory.CreateDirectory(s)
      Catch
         WatchFileSystem = bInitialWatchFileState
         Return String.Empty
      End Try

      ' The refresh must run first so the new folder's item exists for MakeLabelEditable to
      ' find.
      DirectoryRefresh()
      MakeLabelEditable(s)

      WatchFileSystem = bInitialWatchFileState
      Return s
   End Function

   Public Sub DeleteSelectedItems(ByVal warn As Boolean)
      Dim itemCount As Integer = SelectedItems.Count
      If itemCount = 0 Then Return
      Dim item As DirectoryListViewItem
      ' Stays Yes when warn is False, so items are deleted without asking. MessageBox.Show
      ' returns a DialogResult whose Yes has the same value as MsgBoxResult.Yes, so the check
      ' below holds.
      Dim msgBoxResult As MsgBoxResult = MsgBoxResult.Yes
      Dim strWarning As String
      If warn Then
         'The user wants to be warned before items are actually deleted.  Not all items will necessarily be deleted, this
         '  depends on whether the items are in use at the moment of deletion.
         If itemCount = 1 Then
            'In case only 1 item is selected, create a warning that includes the item's filename.
            item = CType(SelectedItems.Item(0), DirectoryListViewItem)
            Dim sFullPath As String = item.FullPath
            Dim sFilename As String = System.IO.Path.GetFileName(sFullPath)
            If Directory.Exists(sFullPath) Then
               strWarning = "Are you sure you want to remove the folder '" & sFilename & "'?" & vbCrLf & _
                   "The folder and its contents will not be moved to the recycle bin!"
            Else
               strWarning = "Are you sure you want to delete '" & sFilename & "'?" & vbCrLf & _
                  "The file will not be moved to the recycle bin!"
            End If
         Else
            'In case more than item was selected, create a more generic warning about deleting multiple items.
            strWarning = "Are you sure you want to delete these " & itemCount & " items?" & vbCrLf & _
               "The items will not be moved to the recycle bin!"
         End If

         'Show the actual warning message.
         msgBoxResult = MessageBox.Show(strWarning, "Confirm File Delete", MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, MessageBoxOptions.RightAlign)

      End If

      ' Deletion is permanent: files go through File.Delete, and folders are removed
      ' recursively with all their contents. An item that fails, for example one in use, is
      ' skipped and stays in the refreshed list.
      If msgBoxResult = MsgBoxResult.Yes Then
         'Turns off any changes to the filesystem from listening to control.  Will refresh the control after
         'changes are made.  Optimization so that the filesystem is not accessed once for each item.
         Dim bInitialWatchFileState As Boolean = WatchFileSystem
         WatchFileSystem = False
         Dim sFullPath As String
         For Each item In SelectedItems
            sFullPath = item.FullPath
            If System.IO.File.Exists(sFullPath) Then
               Try
                  System.IO.File.Delete(sFullPath)
               Catch
               End Try

            ElseIf Directory.Exists(sFullPath) Then
               Try
                  Directory.Delete(sFullPath, True)
               Catch
               End Try

            End If
         Next
         'Refresh control and start listening to filesystem again.
         DirectoryRefresh()
         ' Watching is restored only after the refresh, so the deletions do not also queue a
         ' timer refresh.
         WatchFileSystem = bInitialWatchFileState
      End If
   End Sub

   'Description:  Fires whenever the view of the control changes.
   Private Sub OnViewChanged(ByVal args As ViewChangedEventArgs)
      ' With sub-item styles off, only the first column takes the grey background in Details
      ' view. Leaving Details resets it to white.
      If args.NewView = View.Details Then
         For Each li As ListViewItem In Me.Items
            li.UseItemStyleForSubItems = False
            li.BackColor = COL_0_BACKCOLOR
         Next
      End If
      If args.OldView = View.Details Then
         For Each li As ListViewItem In Me.Items
            li.UseItemStyleForSubItems = False
            li.BackColor = Color.White
         Next
      End If
   End Sub

#End Region

#Region " Private Methods "
   Private Sub AddDirectories()
      Dim directory As System.IO.DirectoryInfo
      Dim root As New DirectoryInfo(_currentDirectory)
      ' Listed before BeginUpdate, so that a folder that cannot be listed leaves the control
      ' drawing.
      Dim directories() As DirectoryInfo = root.GetDirectories()
      Me.BeginUpdate()
      For Each directory In directories
         Dim newFolder As New DirectoryListViewItem(directory.Name)
         newFolder.FullPath = directory.FullName
         newFolder.ItemType = DirectoryListViewItem.FSOType.Folder
         newFolder.ImageIndex = ShImageList.GetShIconIndex(directory.FullName)
         newFolder.Tag = "dir"
         ' The three sub-items must follow the Folder header order set in ColumnsView: size
         ' (blank for folders), type, then date.
         newFolder.SubItems.Add("")
         newFolder.SubItems.Add("File Folder")
         newFolder.SubItems.Add(directory.LastWriteTime.ToString)
         If Me.View = View.Details Then
            newFolder.UseItemStyleForSubItems = False
            newFolder.BackColor = COL_0_BACKCOLOR
         End If
         Me.Items.Add(newFolder)
      Next
      Me.EndUpdate()
   End Sub

   Private Sub AddFiles()
      Dim root As New DirectoryInfo(_currentDirectory)
      Dim files() As FileInfo = root.GetFiles()
      Me.BeginUpdate()
      For Each fi As FileInfo In files
         ' A "*.*" entry shows every file. Otherwise entries must be lowercase "*.ext". For
         ' "Notes.TXT" the lookup is "*.txt", and a file without an extension matches only "*".
         If _fileTypes.Contains("*.*") Or _fileTypes.Contains("*" & fi.Extension.ToLower()) Then
            Dim li As New DirectoryListViewItem(fi.Name)
            li.FullPath = fi.FullName
            li.ItemType = DirectoryListViewItem.FSOType.File
            li.ImageIndex = ShImageList.GetShIconIndex(fi.FullName)
            li.Tag = "file"
            'Contient le libellé à mettre dans la cellule.
            li.SubItems.Add(Format((fi.Length / TO_KB), "###,###,##0") & " KB")
            li.SubItems.Add("File")
            li.SubItems.Add(fi.LastWriteTime.ToString)
            If Me.View = View.Details Then
               li.UseItemStyleForSubItems = False
               li.BackColor = COL_0_BACKCOLOR
            End If
            Me.Items.Add(li)
         End If
      Next
      Me.EndUpdate()
   End Sub

   Private Sub AddDrives()
      Dim fso As FileSystemObject = New FileSystemObjectClass
      Dim currentDrive As Drive
      Dim drivePath As String
      Dim driveType As String

      Me.BeginUpdate()
      'enumerator for each drive
      For Each currentDrive In fso.Drives
         Dim strName As String = String.Empty
         Dim strLabel As String = String.Empty
         Dim totalSpace As Double = 0
         Dim freeSpace As Double = 0
         Dim availableSpace As Double = 0
         ' Drive.Path is like "C:", so FullPath becomes "C:\".
         drivePath = currentDrive.Path & "\"
         driveType = currentDrive.DriveType.ToString

         ' A drive that is not ready, such as an empty disc drive, is listed with a blank name
         ' and zero sizes.
         If currentDrive.IsReady Then
            strName = currentDrive.ShareName
            strLabel = currentDrive.VolumeName
            ' Only network drives have a share name; a local drive shows its volume label.
            If strName.Length = 0 Then strName = strLabel
            totalSpace = currentDrive.TotalSize
            freeSpace = currentDrive.FreeSpace
            availableSpace = currentDrive.AvailableSpace
         End If

         ' OnItemActivate parses the root back out of this "Name  (X:\)" text, so the two must
         ' stay in step.
         Dim li As New DirectoryListViewItem(strName & "  (" & drivePath & ")")
         li.FullPath = drivePath
         li.ItemType = DirectoryListViewItem.FSOType.Drive
         li.ImageIndex = ShImageList.GetShIconIndex(drivePath)
         li.Tag = "drive"
         li.SubItems.Add(driveType)
         ' Shows sizes in units of 1024^3 bytes with one decimal, so 1,610,612,736 bytes shows
         ' as "1.5".
         li.SubItems.Add(Format((totalSpace / TO_GB), "###,###.#"))
         li.SubItems.Add(Format((freeSpace / TO_GB), "###,###.#"))
         If Me.View = View.Details Then
            li.UseItemStyleForSubItems = False
            li.BackColor = COL_0_BACKCOLOR
         End If
         Me.Items.Add(li)
      Next
      Me.EndUpdate()
   End Sub

   Private Function GetTempFolder(ByVal startDirectory As String, ByVal tempPrefix As String) As String
      'Used to get the temporary folder name for the NewFolder
      Dim item As String
      Dim i As Integer = 0
      While i < 100
         ' Tries "New Folder0" through "New Folder99" and creates the first free one. If "New
         ' Folder0" exists, "New Folder1" is used. A name that cannot be created is skipped as
         ' well.
         item = Path.Combine(startDirectory, tempPrefix & i)
         If Not Directory.Exists(item) Then
            Try
               Directory.CreateDirectory(item)
               Return item
            Catch
               i += 1
            End Try
         Else
            i += 1
         End If
      End While
      Return String.Empty
   End Function

   Private Sub MakeLabelEditable(ByVal fullPath As String)
      Dim item As DirectoryListViewItem
      For Each item In Me.Items
         ' Needs an exact, case-sensitive match with the FullName stored by AddDirectories.
         ' BeginEdit works because LabelEdit is enabled in InitializeUI.
         If item.FullPath.Equals(fullPath) Then
            item.BeginEdit()
            Exit For
         End If
      Next
   End Sub
#End Region

#Region " Event Handlers "

   'Events from the FileSystemWatcher
   Private Sub OnFileCreated(ByVal sender As Object, ByVal e As FileSystemEventArgs) _
   Handles watcher.Created
      'Raises to FileCreated
      RaiseEvent FileCreated(Me, e)
      ' _ownerHandleWatch is Nothing until OwnerHandleWatch is set, and Nothing converts to
      ' False, so by default the control refreshes itself. The owner's event is raised first
      ' either way.
      If Not _ownerHandleWatch Then
         _dateTime = DateTime.Now
         ' Each event moves _dateTime forward and starts the timer only if it is idle, so a
         ' burst of changes ends in a single refresh.
         If Not fileSystemTimer.Enabled Then fileSystemTimer.Start()
      End If
   End Sub

   Private Sub OnFileDeleted(ByVal sender As Object, ByVal e As FileSystemEventArgs) _
   Handles watcher.Deleted
      'Raises to FileDeleted
      RaiseEvent FileDeleted(Me, e)
      If Not _ownerHandleWatch Then
         Console.WriteLine("OnFileDeleted" & DateTime.Now.Millisecond.ToString)
         _dateTime = DateTime.Now
         If Not fileSystemTimer.Enabled Then fileSystemTimer.Start()
      End If
   End Sub

   Private Sub OnFileRenamed(ByVal sender As Object, ByVal e As RenamedEventArgs) _
   Handles watcher.Renamed
      'Raises to FileRenamed
      RaiseEvent FileRenamed(Me, e)
      If Not _ownerHandleWatch Then
         Console.WriteLine("OnFileRenamed" & (DateTime.Now.Subtract(_dateTime)).ToString)
         _dateTime = DateTime.Now
         ' A rename refreshes at once instead of going through the timer.
         DirectoryRefresh()
      End If
   End Sub


   'Description:  Fires whenever the DirectoryChanged event should fire from this namespace's control.
   Private Sub OnDirectoryChanged()
      If Not OwnerHandleWatch Then
         Try
            ' The watcher is retargeted only when the control handles its own refresh.
            ' "MyComputer" is not a directory, so for it the setter throws ArgumentException
            ' and the watcher keeps its previous folder.
            watcher.Path = _currentDirectory
         Catch ex As ArgumentException
         End Try
      End If
      Dim args As New DirectoryListViewEventArgs(Me.CurrentDirectory)
      'raises the event to sender elements
      RaiseEvent DirectoryChanged(Me, args)
   End Sub

   'Description:  Fires whenever the HistoryChanged event should fire from this namespace's control.
   Private Sub OnHistoryChanged()
      Dim args As New HistoryListEventArgs(_history.ToStringArray)
      'raises the event to sender elements
      RaiseEvent HistoryChanged(Me, args)
   End Sub

   'Description:  Fires whenever FileSystemWatcher activity is detected.  Depending on when the
   '   last filesystem change occurred, this DirectoryListView may or may not refresh.
   Private Sub WaitOnFileSystemIdle(ByVal sender As Object, ByVal e As ElapsedEventArgs) Handles fileSystemTimer.Elapsed
     Dim span As TimeSpan = (DateTime.Now.Subtract(_dateTime))
     ' Compares the Milliseconds component of the gap since the last recorded event against
     ' 100. Until it passes, the timer keeps ticking every 50 ms. After that the timer stops
     ' and the list refreshes.
     If span.Milliseconds > 100 Then
       fileSystemTimer.Stop()
       DirectoryRefresh()
     Else
       Console.WriteLine("not refreshing yet:  " & DateTime.Now.Millisecond.ToString)
     End If
   End Sub

   'After each label edit for the listview.  Checks to see if it is a file or a folder
   '   and adjust accordingly.
   'The item's tag property contains the word "file" if it is a file.  See AddFiles().
   Private Sub DirectoryListView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) _
   Handles MyBase.AfterLabelEdit
      Dim fso As New Scripting.FileSystemObjectClass
      Dim item As DirectoryListViewItem = CType(Items(e.Item), DirectoryListViewItem)

      Dim label As String = e.Label
      Dim fullpath As String = item.FullPath
      Dim filename As String = System.IO.Path.GetFileName(fullpath)

      ' Label is Nothing when the user cancels the edit.
      If Not label Is Nothing Then
         If Not label.Equals(String.Empty) Then
            If Not label.Equals(filename) Then
               Dim dest = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(fullpath), label)
               Dim fileType As String
               If System.IO.File.Exists(fullpath) Then
                  fileType = "f"
               ElseIf System.IO.Directory.Exists(fullpath) Then
                  fileType = "d"
               Else
                  fileType = "n"
               End If
               'gives cancel action if item was deleted or trying to rename a file's extension.
               Dim file As Scripting.File
               Dim folder As Scripting.Folder
               Select Case fileType
                  Case "f"
                     file = fso.GetFile(fullpath)
                     Dim oldExtension As String = System.IO.Path.GetExtension(fullpath)
                     Dim newExtension As String = System.IO.Path.GetExtension(label)
                     ' The extension comparison is case-sensitive, so renaming "a.TXT" to
                     ' "a.txt" is also refused.
                     If Not newExtension.Equals(oldExtension) Then
                        'Extensions are not the same;  cancel the action.
                        e.CancelEdit = True
                     End If
                  Case "d"
                     folder = fso.GetFolder(fullpath)
                  Case Else
                     ' The item is gone from disk, so the edit is cancelled below.
                     dest = fullpath
               End Select

               If Not e.CancelEdit AndAlso Not filename.Equals(label) Then
                  Select Case fileType
                     Case "f"
                        Try
                           ' The rename goes through the Scripting File object. While watching
                           ' is on, the watcher's Renamed event then triggers a refresh.
                           file.Name = label
                           item.FullPath = dest
                           item.Text = label
                           Items.Item(e.Item) = item
                        Catch
                           e.CancelEdit = True
                        End Try

                     Case "d"
                        Try
                           folder.Name = label
                           item.FullPath = dest
                           item.Text = CType(dest, String)
                           Items.Item(e.Item) = item
                        Catch
                           e.CancelEdit = True
                        End Try

                     Case Else
                        e.CancelEdit = True
                  End Select
               Else
                  e.CancelEdit = True
               End If 'filename = label
            Else
               e.CancelEdit = True
            End If 'label = filename
         Else
            e.CancelEdit = True
         End If
      Else
         e.CancelEdit = True
      End If        'not null

   End Sub

#End Region

#Region " Properties "

   '   Description:  Contains the current directory.
   <BrowsableAttribute(False)> _
   Public ReadOnly Property CurrentDirectory() As String
      Get
         Return _currentDirectory
      End Get
   End Property

   '   Description:  Shows the view of this control.
   <BrowsableAttribute(True)> _
   Public Shadows Property View() As System.Windows.Forms.View
      Get
         Return MyBase.View
      End Get
      Set(ByVal Value As System.Windows.Forms.View)
         ' Built before the base view changes so that OldView holds the previous view. This
         ' property Shadows ListView.View, so setting View through a ListView reference skips
         ' OnViewChanged.
         Dim args As New ViewChangedEventArgs(Me.View, Value)
         MyBase.View = Value
         Me.OnViewChanged(args)
      End Set
   End Property

   '   Description:  Contains the history of this control so that it can be fed to HistoryListEventArgs
   <BrowsableAttribute(False)> _
   Public ReadOnly Property PathHistory() As String()
      Get
         Return _history.ToStringArray
      End Get
   End Property

   '   Description:  Contains the file filters.  This is how the control will show or hide files in a directory.
   <BrowsableAttribute(False)> _
   Public Property FileTypes() As String()
      Get
         ' Never returns an empty array.
         If _fileTypes.Count = 0 Then
            Dim str(0) As String
            str(0) = "*.*"
            Return str
         Else
            Dim str(_fileTypes.Count - 1) As String
            _fileTypes.CopyTo(str, 0)
            Return str
         End If
      End Get
      Set(ByVal Value As String())
         ' Replaces all filters and relists at once. A Nothing array makes AddRange throw after
         ' the old filters are cleared and before the refresh.
         _fileTypes.Clear()
         _fileTypes.AddRange(Value)
         DirectoryRefresh()
      End Set
   End Property


   '   Description:  Decides whether or not the control will automatically launch a file when
   '   double clicked.
   <BrowsableAttribute(True)> _
   <Description("Indicates whether a file will be launched by its associated application when double clicked.")> _
   Public Property LaunchOnItemActivate() As Boolean
      Get
         Return _launchOnItemActivate
      End Get
      Set(ByVal Value As Boolean)
         _launchOnItemActivate = Value
      End Set
   End Property


#Region " Hidden Properties "

   '   Description:  Is used to alter the view to Folder or Drive for the set and get properties.
   <BrowsableAttribute(False)> _
   Private Property ColumnsView() As DirectoryListViewItem.FSOType
      Get
         Return _columnsView
      End Get
      Set(ByVal Value As DirectoryListViewItem.FSOType)
         ' File maps to Folder because files are only listed inside folders. Headers are
         ' rewritten only when the kind actually changes. Columns(0) to Columns(3) must already
         ' exist from InitializeUI.
         If Value = DirectoryListViewItem.FSOType.File Then Value = DirectoryListViewItem.FSOType.Folder
         If Not _columnsView = Value Then
            _columnsView = Value
            If _columnsView = DirectoryListViewItem.FSOType.Folder Then
               Me.Columns(0).Text = "Name"
               Me.Columns(0).Width = 150
               Me.Columns(0).TextAlign = HorizontalAlignment.Left
               Me.Columns(1).Text = "Size"
               Me.Columns(1).Width = 100
               Me.Columns(1).TextAlign = HorizontalAlignment.Right
               Me.Columns(2).Text = "Type"
               Me.Columns(2).Width = 100
               Me.Columns(2).TextAlign = HorizontalAlignment.Left
               Me.Columns(3).Text = "Date Modified"
               Me.Columns(3).Width = 150
               Me.Columns(3).TextAlign = HorizontalAlignment.Left
            Else
               Me.Columns(0).Text = "Name"
               Me.Columns(0).Width = 150
               Me.Columns(0).TextAlign = HorizontalAlignment.Left
               Me.Columns(1).Text = "Type"
               Me.Columns(1).Width = 100
               Me.Columns(1).TextAlign = HorizontalAlignment.Left
               Me.Columns(2).Text = "Total Size"
               Me.Columns(2).Width = 100
               Me.Columns(2).TextAlign = HorizontalAlignment.Right
               Me.Columns(3).Text = "Free Space"
               Me.Columns(3).Width = 100
               Me.Columns(3).TextAlign = HorizontalAlignment.Right
            End If
         End If
      End Set
   End Property

   <BrowsableAttribute(False)> _
   Private Shadows Property LargeImageList() As ImageList
      Get
         Return MyBase.LargeImageList
      End Get
      Set(ByVal Value As ImageList)
         MyBase.LargeImageList = Value
      End Set
   End Property

   <BrowsableAttribute(False)> _
   Private Shadows Property SmallImageList() As ImageList
      Get
         Return MyBase.SmallImageList
      End Get
      Set(ByVal Value As ImageList)
         MyBase.SmallImageList = Value
      End Set
   End Property

#End Region

#Region " FileSystemWatcher and Timer Controlling Properties "


   '   Description:  This property tell that the FileSystemWatcher must
   '   or not to enabling the raising events.
   <BrowsableAttribute(True)> _
   <Description("Gets or sets whether this control's FileSystemWatcher will listen to file system change notifications and raises events when a directory, or file in a directory, changes.")> _
   Public Property WatchFileSystem() As Boolean
      Get
         Return watcher.EnableRaisingEvents
      End Get
      Set(ByVal Value As Boolean)
         Try
            watcher.EnableRaisingEvents = Value
         Catch
         End Try
      End Set
   End Property

   '   Description:  Determines the Filter of the Watcher.  This will affect notifications.
   <BrowsableAttribute(True)> _
   <Description("Gets or sets the FileSystemWatcher filter string, used to determine what files are monitored in a directory.")> _
   Public Property WatchFilter() As String
      Get
         Return watcher.Filter
      End Get
      Set(ByVal Value As String)
         watcher.Filter = Value
      End Set
   End Property

   '   Description:  Determines if the watcher will warn sub-directories of modifications.
   <BrowsableAttribute(True)> _
   <Description("Gets or sets a value indicating whether subdirectories within the specified path should be monitored by the FileSystemWatcher.")> _
   Public Property WatchSubdirectories() As Boolean
      Get
         Return watcher.IncludeSubdirectories
      End Get
      Set(ByVal Value As Boolean)
         watcher.IncludeSubdirectories = Value
      End Set
   End Property

   '   Description:  Determines if the owner of the directorylistview is handling the FileSystemWatcher
   '   events.  In other words, does the directory view automatically update the listview after an event
   '   occurs?  Or is the onwer object responsible for updating it?
   <BrowsableAttribute(True)> _
   <Description("Gets or sets whether this control automatically responds to FileSystemWatcher events.  When false, DirectoryRefresh() is called.  When true, the owner is responsible for handling FileCreated, FileDeleted and FileChangedEvents.")> _
   Public Property OwnerHandleWatch() As Boolean
      Get
         Return _ownerHandleWatch
      End Get
      Set(ByVal Value As Boolean)
         _ownerHandleWatch = Value
      End Set
   End Property

#End Region

#End Region


   ''' <summary>
   ''' A ring buffer of visited directories used as a back stack: AddItem pushes,
   ''' RemoveCurrentItem pops, and PeekCurrentItem reads the top.
   ''' </summary>
   Public Class HistoryList
      'Description:  This class is used to help keep track of how many times
      ' a directory listing had been visited through the DirectoryNew method.  To
      ' add to history, call AddItem.  This class does not currently support automatic
      ' elimination of directory listings if a directory does not exist.
      ' It is also a Circular Queue.
      Private capacity As Integer
      Private list As String()
      Private ptr As Integer
      Private count As Integer
      Public Sub New()
         Me.New(10)
      End Sub

      ''' <summary>
      ''' Stores up to size entries in a ring. With the default size of 10, ptr starts at 9, so
      ''' the first AddItem wraps it to slot 0. An eleventh AddItem overwrites the oldest entry.
      ''' </summary>
      Public Sub New(ByVal size As Integer)
         Dim s As String
         ptr = 9
         count = 0
         capacity = size
         list = Array.CreateInstance(GetType(String), capacity)
         For Each s In list
            s = String.Empty
         Next
      End Sub

      Public Sub AddItem(ByVal path As String)
         ptr += 1
         ptr = ptr Mod capacity
         list(ptr) = path
      End Sub

      Public Function RemoveCurrentItem() As String
         Dim temp As String = list(ptr)
         list(ptr) = String.Empty
         ' Steps back with wrap-around, so with capacity 10 the pointer moves from slot 0 to
         ' slot 9. The removed slot is left as String.Empty.
         ptr = (ptr - 1 + capacity) Mod capacity
         Return temp
      End Function

      Public Function PeekCurrentItem() As String
         Return list(ptr)
      End Function

      Public Function GetItemAtIndex(ByVal index As Integer) As String
         ' Maps indexes from minus capacity upward into range, so with capacity 10, -1 reads
         ' slot 9 and 12 reads slot 2.
         index = (index + capacity) Mod capacity
         Return list(index)
      End Function

      Public Function ToStringArray() As String()
         ' Returns the internal array itself, in slot order rather than visit order. A caller
         ' that writes to it changes the history.
         Return list
      End Function

      Public Function GetCurrentIndex() As Integer
         Return ptr
      End Function
   End Class

   'Event Arguments
   Public Class HistoryListEventArgs
      Inherits EventArgs
      Private _historyList As Object

      Public Sub New(ByVal HistoryList As String())
         _historyList = HistoryList
      End Sub

      Public ReadOnly Property HistoryList() As String()
         Get
            Return CType(_historyList, String())
         End Get
      End Property

   End Class

   Public Class DirectoryListViewEventArgs
      Inherits EventArgs
      Private _directory As String
      Public Sub New(ByVal CurrentDirectory As String)
         _directory = CurrentDirectory
      End Sub

      Public ReadOnly Property Directory() As String
         Get
            Return _directory
         End Get
      End Property
   End Class

#Region " Event Delegates "

   Public Delegate Sub DirectoryChangedEventHandler(ByVal sender As Object, ByVal e As DirectoryListViewEventArgs)
   Public Delegate Sub FileCreatedEventHandler(ByVal sender As Object, ByVal e As FileSystemEventArgs)
   Public Delegate Sub FileDeletedEventHandler(ByVal sender As Object, ByVal e As FileSystemEventArgs)
   Public Delegate Sub FileRenamedEventHandler(ByVal sender As Object, ByVal e As RenamedEventArgs)
   Public Delegate Sub HistoryChangedEventHandler(ByVal sender As Object, ByVal e As HistoryListEventArgs)

#End Region

End Class
