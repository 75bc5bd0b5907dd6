Imports System.Reflection
Imports OBVODEX.Net.Applications
Imports OBVODEX.Net.Controls

Public Class EmulatorManagerUITests

    ''' <summary>
    ''' Opens the window as "-e FILE" does on a system file beside an image, and lets its timer load
    ''' the project and its splash screen close.
    ''' </summary>
    <Fact>
    Public Sub OpensOnASystemFileWithItsRowTheInstalledVersionAndItsFolder()
        Using install As New StandInInstall, dir As New TempFolder
            install.Register("intellect window")
            Dim sys As String = dir.Add("camera.dvtisys", EmulatorManagerTests.SystemFileText("02050012"))
            EmulatorManagerTests.AddImage(dir, "photo.bmp")
            Using form As New EmulatorManagerUI(EMAction.OpenEM, sys)
                form.Show()
                Dim row As ListView = CType(form.Controls.Find("lvSystemFile", True).Single(), ListView)
                Dim limit As Date = Date.Now.AddSeconds(10)
                ' The loop ends once the system file row has appeared and only the main window
                ' remains open, or after ten seconds. More than one open form means the splash
                ' screen is still up.
                While (row.Items.Count = 0 OrElse Application.OpenForms.Count > 1) AndAlso Date.Now < limit
                    Application.DoEvents()
                    Threading.Thread.Sleep(20)
                End While

                ' The row's columns are the file name, the full software version name and the
                ' system type.
                Assert.Equal(New String() {"camera.dvtisys", "Intellect 2.5.12", "OBVODEX1000"},
                             row.Items.Cast(Of ListViewItem)().Single().SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray())
                Dim versions As ComboBox = CType(form.Controls.Find("shcbInstalledVersions", True).Single(), ComboBox)
                Dim version As String = FileVersionInfo.GetVersionInfo(install.IntellectPath).ProductVersion
                Assert.Contains(version, versions.Items.Cast(Of ShComboBoxItem)().Select(Function(i) i.Text))
                ' The installed version is expected to be listed and preselected under the
                ' ProductVersion of its program file.
                Assert.Equal(version, CType(versions.SelectedItem, ShComboBoxItem).Text)
                Dim explorer As FileExplorer = CType(form.Controls.Find("FileExplorer1", True).Single(), FileExplorer)
                ' The explorer opens on the folder of the system file given on the command line.
                Assert.Equal(dir.Path, explorer.Directory)

                ' Without launching on double click, activating a file in the explorer adds it.
                CType(form.Controls.Find("chkFileDoubleClick", True).Single(), CheckBox).Checked = False
                explorer.ListView.Items.Cast(Of ListViewItem)().Single(Function(i) i.Text = "photo.bmp").Selected = True
                ' OnItemActivate is protected, so reflection raises ItemActivate on the selected
                ' item, as a double click or Enter would.
                GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(explorer.ListView, New Object() {EventArgs.Empty})
                Dim images As ListView = CType(form.Controls.Find("lvImages", True).Single(), ListView)
                Assert.Equal(New String() {"photo.bmp"}, images.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                form.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub AnotherVersionsComboKeepsTheSharedIconList()
        ' hImageList is Shared, so one value serves every ShComboBox. The test sets a known value,
        ' builds one more combo, and expects the value unchanged.
        Dim before As IntPtr = ShComboBox.hImageList
        Try
            ShComboBox.hImageList = New IntPtr(4096)
            Using second As New ShComboBox
                Assert.Equal(New IntPtr(4096), ShComboBox.hImageList)
            End Using
        Finally
            ' Restores the shared handle even when an assertion fails, so later tests see the
            ' original list.
            ShComboBox.hImageList = before
        End Try
    End Sub

End Class
