Imports System.Reflection
Imports OBVODEX.Net.Controls

Public Class FileExplorerTests

    <Fact>
    Public Sub TurnsTheFilterStringIntoFileTypesAndFollowsThePickedOne()
        Using dir As New TempFolder
            dir.Add("a.bmp")
            dir.Add("b.jpg")
            Using explorer As New FileExplorer
                ' With no filter set, the list shows every file.
                Assert.Equal(New String() {"*.*"}, explorer.ListView.FileTypes)

                ' The filter uses pairs of display text and patterns separated by "|", with ";"
                ' separating several patterns. The display text is kept exactly, double space
                ' included.
                explorer.FileTypeFilter = "Bitmaps  (*.bmp)|*.bmp|Pictures|*.jpg;*.jpeg"
                ' The first file type is applied when the folder is shown, so only a.bmp is
                ' listed.
                explorer.Directory = dir.Path
                Assert.Equal(0, explorer.CurrentFileTypeIndex)
                Assert.Equal(New String() {"*.bmp"}, explorer.ListView.FileTypes)
                Assert.Equal(New String() {"a.bmp"}, explorer.ListView.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())

                ' The combo box is a child control, found by name through a recursive search.
                Dim combo As ComboBox = CType(explorer.Controls.Find("cbFileTypes", True).Single(), ComboBox)
                Assert.Equal(New String() {"Bitmaps  (*.bmp)", "Pictures"}, combo.Items.Cast(Of FileExplorer.FileType)().Select(Function(t) t.DisplayText).ToArray())
                combo.SelectedIndex = 1
                ' Setting SelectedIndex in code does not raise SelectionChangeCommitted in Windows
                ' Forms, so the protected handler is invoked to act like a user's pick.
                GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(combo, New Object() {EventArgs.Empty})
                Assert.Equal(1, explorer.CurrentFileTypeIndex)
                Assert.Equal(New String() {"*.jpg", "*.jpeg"}, explorer.ListView.FileTypes)
                Assert.Equal(New String() {"b.jpg"}, explorer.ListView.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            End Using
        End Using
    End Sub

End Class
