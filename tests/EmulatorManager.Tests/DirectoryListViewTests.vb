Imports OBVODEX.Net.Controls

Public Class DirectoryListViewTests

    ''' <summary>
    ''' Raises AfterLabelEdit as the list view does when the user ends an edit.
    ''' </summary>
    Private Class EditableListView
        Inherits DirectoryListView

        Public Function EndEdit(ByVal text As String, ByVal label As String) As Boolean
            Dim index As Integer = Items.Cast(Of ListViewItem)().First(Function(i) i.Text = text).Index
            Dim args As New LabelEditEventArgs(index, label)
            OnAfterLabelEdit(args)
            Return Not args.CancelEdit
        End Function
    End Class

    <Fact>
    Public Sub RenamesByLabelEditButRefusesAnExtensionChange()
        Using dir As New TempFolder
            dir.Add("photo.bmp")
            Directory.CreateDirectory(IO.Path.Combine(dir.Path, "old folder"))
            Using view As New EditableListView
                view.DirectoryNew(dir.Path)

                view.EndEdit("photo.bmp", "renamed.bmp")
                Assert.Equal(New String() {"renamed.bmp"}, Directory.GetFiles(dir.Path).Select(AddressOf IO.Path.GetFileName).ToArray())
                view.EndEdit("old folder", "new folder")
                Assert.Equal(New String() {"new folder"}, Directory.GetDirectories(dir.Path).Select(AddressOf IO.Path.GetFileName).ToArray())

                Assert.False(view.EndEdit("renamed.bmp", "renamed.jpg"))
                Assert.True(File.Exists(IO.Path.Combine(dir.Path, "renamed.bmp")))
            End Using
        End Using
    End Sub

End Class
