Imports OBVODEX.Net.Controls

''' <summary>
''' Each test drives a DirectoryListView over a TempFolder and checks its listing, its navigation
''' history and its renames against the real file system.
''' </summary>
Public Class DirectoryListViewTests

    ''' <summary>
    ''' Raises AfterLabelEdit as the list view does when the user ends an edit, and counts
    ''' DirectoryChanged.
    ''' </summary>
    Private Class TestListView
        Inherits DirectoryListView

        ''' <summary>
        ''' Counts DirectoryChanged events from construction on.
        ''' </summary>
        Public Changes As Integer

        Public Sub New()
            ' Attached in the constructor, so the first DirectoryNew already counts.
            AddHandler DirectoryChanged, Sub(sender, e) Changes += 1
        End Sub

        ''' <summary>
        ''' Finds the item by its displayed text, and First throws if none matches. It then passes
        ''' the same arguments the control gets when a user ends an edit. The result is False when
        ''' the handler set CancelEdit, which means the new label was refused.
        ''' </summary>
        Public Function EndEdit(ByVal text As String, ByVal label As String) As Boolean
            Dim index As Integer = Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text).Index
            Dim args As New LabelEditEventArgs(index, label)
            OnAfterLabelEdit(args)
            Return Not args.CancelEdit
        End Function

        ''' <summary>
        ''' Sorted, so the assertions do not depend on the order in which the control adds items.
        ''' </summary>
        Public Function Names() As String()
            Return Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).OrderBy(Function(n) n).ToArray()
        End Function

        Public Function History() As String()
            ' Empty and Nothing entries of PathHistory are dropped, so the result holds only the
            ' paths that navigation recorded.
            Return PathHistory.Where(Function(p) Not String.IsNullOrEmpty(p)).ToArray()
        End Function
    End Class

    <Fact>
    Public Sub NavigatesWithHistoryBackUpAndJump()
        Using dir As New TempFolder
            Dim a As String = dir.Path
            Dim b As String = IO.Path.Combine(a, "b")
            Dim c As String = IO.Path.Combine(b, "c")
            Directory.CreateDirectory(c)
            Using view As New TestListView
                view.DirectoryNew(a)
                view.DirectoryNew(b)
                ' Navigating to the folder already shown is expected to change nothing: Changes
                ' stays 2 and the history still holds only a.
                view.DirectoryNew(b)
                Assert.Equal(2, view.Changes)
                Assert.Equal(New String() {a}, view.History())

                view.DirectoryNew(c)
                ' From c, Up is expected to go to b and to record c, giving a, b, c as the
                ' history.
                view.DirectoryUp()
                Assert.Equal(b, view.CurrentDirectory)
                Assert.Equal(New String() {a, b, c}, view.History())

                ' Jumping to index 1 of a, b, c makes b current and cuts the history back to the
                ' entries before it, leaving only a.
                view.DirectoryHistoryJump(1)
                Assert.Equal(b, view.CurrentDirectory)
                Assert.Equal(New String() {a}, view.History())

                ' Back returns to the last recorded folder (a) and removes it. A second Back with
                ' an empty history leaves a current.
                view.DirectoryBack()
                Assert.Equal(a, view.CurrentDirectory)
                Assert.Empty(view.History())
                view.DirectoryBack()
                Assert.Equal(a, view.CurrentDirectory)

                ' Up from a drive root leaves the folder tree for the "MyComputer" view, which
                ' lists only drives. NotEmpty keeps Assert.All from passing on an empty list.
                view.DirectoryNew(IO.Path.GetPathRoot(a))
                view.DirectoryUp()
                Assert.Equal("MyComputer", view.CurrentDirectory)
                Assert.All(view.Items.Cast(Of DirectoryListViewItem)(), Sub(i) Assert.Equal(DirectoryListViewItem.FSOType.Drive, i.ItemType))
                Assert.NotEmpty(view.Items)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RefreshShowsChangesWithoutHistoryOrEvent()
        Using dir As New TempFolder
            Using view As New TestListView
                view.DirectoryNew(dir.Path)
                dir.Add("late.bmp")
                ' The listing is a snapshot taken at navigation, so a file added afterwards is not
                ' shown yet.
                Assert.Empty(view.Names())
                view.DirectoryRefresh()
                Assert.Equal(New String() {"late.bmp"}, view.Names())
                ' DirectoryRefresh reloads the listing without counting as navigation: Changes
                ' stays at 1 and the history stays empty.
                Assert.Equal(1, view.Changes)
                Assert.Empty(view.History())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RefreshesItselfOnItsOwnThreadWhenAFileAppears()
        Using dir As New TempFolder, view As New TestListView
            view.DirectoryNew(dir.Path)
            view.WatchFileSystem = True
            Dim threads As New List(Of Integer)
            AddHandler view.FileCreated, Sub(sender, e) threads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
            dir.Add("late.bmp")
            Dim limit As Date = Date.Now.AddSeconds(10)
            ' Pumps messages for up to ten seconds, so work the control hands to the UI thread can
            ' run. The last assertion expects every FileCreated call on the test thread.
            While view.Names().Length = 0 AndAlso Date.Now < limit
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
            Assert.Equal(New String() {"late.bmp"}, view.Names())
            Assert.All(threads, Sub(id) Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, id))
        End Using
    End Sub

    <Fact>
    Public Sub ListsOnlyTheFileTypesAskedFor()
        Using dir As New TempFolder
            dir.Add("a.bmp")
            dir.Add("B.BMP")
            dir.Add("c.jpg")
            dir.Add("noext")
            Directory.CreateDirectory(IO.Path.Combine(dir.Path, "sub.jpg"))
            Using view As New TestListView
                view.DirectoryNew(dir.Path)
                ' With no filter set, every file and folder is listed.
                Assert.Equal(New String() {"a.bmp", "B.BMP", "c.jpg", "noext", "sub.jpg"}, view.Names())
                view.FileTypes = New String() {"*.bmp"}
                ' Patterns are expected to match regardless of case (B.BMP), and folders stay
                ' listed whatever their names, as sub.jpg shows.
                Assert.Equal(New String() {"a.bmp", "B.BMP", "sub.jpg"}, view.Names())
                view.FileTypes = New String() {"*.jpg", "*"}
                ' A lone "*" is expected to match only names without an extension: noext is
                ' listed, while a.bmp and B.BMP drop out.
                Assert.Equal(New String() {"c.jpg", "noext", "sub.jpg"}, view.Names())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub CreatesTheFirstFreeNewFolder()
        Using dir As New TempFolder
            Directory.CreateDirectory(IO.Path.Combine(dir.Path, "New Folder0"))
            Using view As New TestListView
                view.DirectoryNew(dir.Path)
                Dim created As String = view.CreateFolder()
                ' "New Folder0" is taken, so the first free number is 1, and the full path of the
                ' new folder is returned. The listing then shows it without a separate refresh.
                Assert.Equal(IO.Path.Combine(dir.Path, "New Folder1"), created)
                Assert.True(Directory.Exists(created))
                Assert.Equal(New String() {"New Folder0", "New Folder1"}, view.Names())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub RenamesByLabelEditButRefusesAnExtensionChange()
        Using dir As New TempFolder
            dir.Add("photo.bmp")
            Directory.CreateDirectory(IO.Path.Combine(dir.Path, "old folder"))
            Using view As New TestListView
                view.DirectoryNew(dir.Path)

                ' Ending an edit renames the file on disk, and the same path renames a folder.
                view.EndEdit("photo.bmp", "renamed.bmp")
                Assert.Equal(New String() {"renamed.bmp"}, Directory.GetFiles(dir.Path).Select(AddressOf IO.Path.GetFileName).ToArray())
                view.EndEdit("old folder", "new folder")
                Assert.Equal(New String() {"new folder"}, Directory.GetDirectories(dir.Path).Select(AddressOf IO.Path.GetFileName).ToArray())

                ' A new label that changes a file's extension is refused: EndEdit returns False
                ' and the file keeps its old name.
                Assert.False(view.EndEdit("renamed.bmp", "renamed.jpg"))
                Assert.True(File.Exists(IO.Path.Combine(dir.Path, "renamed.bmp")))
            End Using
        End Using
    End Sub

End Class
