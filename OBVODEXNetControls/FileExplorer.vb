' A user control that wraps a DirectoryListView with toolbars for navigation, a "files of type"
' combobox, a history popup menu and view menus. The FileTypeFilter string is parsed into FileType
' objects held in FileTypes and bound to cbFileTypes. The chosen entry becomes currentFileType,
' and its extension array is pushed to DirectoryListView1.FileTypes. Toolbar and menu handlers
' call into DirectoryListView1. Its DirectoryChanged event refreshes the folder name in TextBox1,
' and its mouse and drag events are re-raised unchanged as the FileExplorer* events. FileTypes
' must exist before FileTypeFilter is first assigned, which the constructor ensures.
Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Math
Imports OBVODEX.Net.Utils

<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.ListView))> _
Public Class FileExplorer

#Region " Events "

    '=================================================================================
    '   Events
    '=================================================================================

    Event FileExplorerItemClick(ByVal sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Each FileExplorer* event is raised only by the matching DirectoryListView1 handler in the
    ''' Listview Event Handlers region, passing the list view's original sender and arguments
    ''' straight through.
    ''' </summary>
    Event FileExplorerItemDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Event FileExplorerItemActivate(ByVal sender As Object, ByVal e As System.EventArgs)

    Event FileExplorerSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Event FileExplorerDirectoryChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Event FileExplorerItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

    Event FileExplorerDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

    Event FileExplorerDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

    Event FileExplorerDragLeave(ByVal sender As Object, ByVal e As System.EventArgs)

    Event FileExplorerDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)

    Event FileExplorerGiveFeedBack(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs)

#End Region

#Region " Fields "

    '=================================================================================
    '   Variables
    '=================================================================================

    Private FileTypes As ArrayList
    ''' <summary>
    ''' Backing store for FileTypeFilter; the getter turns Nothing into an empty string, and the
    ''' setter never stores Nothing or an empty string.
    ''' </summary>
    Private _fileTypeFilter As String
    ''' <summary>
    ''' The FileType currently applied to the list view; CurrentFileTypeIndex is its position in
    ''' FileTypes, so it must be an element of that list to report a valid index.
    ''' </summary>
    Private currentFileType As FileType
    ''' <summary>
    ''' Read directly by GetShortCutPath for MyProjects, so that path is Nothing until ProjectPath
    ''' is assigned or its getter is first read.
    ''' </summary>
    Private _projectPath As String

    Private COL_0_BACKCOLOR As System.Drawing.Color = System.Drawing.Color.FromArgb(247, 247, 247)
#End Region

#Region " Constructor "

    ''' <summary>
    ''' FileTypes has to be created before FileTypeFilter is assigned, because the setter's call to
    ''' AddFileTypes clears and fills that list. Assigning Nothing loads the single "All files"
    ''' entry and selects it.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Initialize File Types
        FileTypes = New ArrayList(6)

        ' Initialize FileTypeFilter (sets the FileTypes property of the InternalListView,
        '   populates the cbFileTypes combobox, and sets the CurrentFileTypeIndex)
        Me.FileTypeFilter = Nothing

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Exposes the inner list view itself, so callers can reach members this control does not wrap;
    ''' hidden from the property grid.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
        Public ReadOnly Property ListView() As DirectoryListView
        Get
            Return DirectoryListView1
        End Get
    End Property

    <System.ComponentModel.Browsable(True) _
    , System.ComponentModel.Description("Available views are: List, Details, LargeIcons, SmallIcons.")> _
    Public Property View() As System.Windows.Forms.View
        Get
            Return Me.DirectoryListView1.View
        End Get
        Set(ByVal Value As System.Windows.Forms.View)
            Me.DirectoryListView1.View = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from designer serialization so no folder path is written into the hosting form's
    ''' generated code.
    ''' </summary>
    <System.ComponentModel.Browsable(False) _
    , System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Directory() As String
        Get
            Return DirectoryListView1.CurrentDirectory
        End Get
        Set(ByVal Value As String)
            ' Navigation is done by the list view; the getter reads back whatever CurrentDirectory
            ' it settles on.
            DirectoryListView1.DirectoryNew(Value)
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue only tells the designer which value counts as default; the code never assigns
    ''' it, and the constructor's Nothing produces "All files  (*.*)|*.*".
    ''' </summary>
    <System.ComponentModel.Browsable(True) _
    , System.ComponentModel.DefaultValue("All files  (*.*)|*.*|Image files  (*.bmp, *.jpg)|*.bmp;*.jpg") _
    , System.ComponentModel.Description("Filter string that indicates the file type options to display in the 'Files of Type' ComboBox." + vbCrLf + vbCrLf + _
    "Format:  <description> | <extensions>" + vbCrLf + "Example: All files  (*.*)|*.*|Image files  (*.bmp, *.jpg)|*.bmp;*.jpg")> _
    Public Property FileTypeFilter() As String
        Get
            If _fileTypeFilter Is Nothing Then
                _fileTypeFilter = String.Empty
            End If
            Return _fileTypeFilter
        End Get
        Set(ByVal Value As String)
            ' Or evaluates both sides, which is harmless here because String.Compare accepts
            ' Nothing without throwing. Nothing or "" both fall back to the single all-files
            ' filter.
            If Value Is Nothing Or String.Compare(Value, String.Empty) = 0 Then
                _fileTypeFilter = "All files  (*.*)|*.*"
            Else
                _fileTypeFilter = Value
            End If

            ' Rebuilds FileTypes and the combobox from scratch, so entries from any earlier filter
            ' are discarded.
            AddFileTypes(_fileTypeFilter)

            ' Selecting entry 0 keeps the list view's extension filter in step with the first item
            ' the rebound combobox shows.
            CurrentFileTypeIndex = 0

        End Set
    End Property

    <System.ComponentModel.Browsable(False) _
         , System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property CurrentFileTypeIndex() As Integer
        Get
            ' ArrayList.IndexOf returns -1 when currentFileType is not in the rebuilt list.
            Return Me.FileTypes.IndexOf(currentFileType)
        End Get
        Set(ByVal Value As Integer)
            ' Value must lie in 0 to FileTypes.Count - 1; ArrayList.Item throws for anything
            ' outside that, so the Nothing test only skips null entries.
            If Not (FileTypes.Item(Value) Is Nothing) Then
                currentFileType = CType(FileTypes.Item(Value), FileType)
                ' Hands the list view the extension patterns, e.g. {"*.bmp", "*.jpg"} for the
                ' image entry of the default filter.
                Me.DirectoryListView1.FileTypes = currentFileType.ValueText
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True) _
    , System.ComponentModel.Description("Default absolute path for the project directory.")> _
    Public Property ProjectPath() As String
        Get
            ' Normalises Nothing to an empty string so callers of the property never receive
            ' Nothing.
            If _projectPath Is Nothing Then
                _projectPath = String.Empty
            End If
            Return _projectPath
        End Get
        Set(ByVal Value As String)
            If Value Is Nothing Then
                _projectPath = ""
            Else
                _projectPath = Value
            End If
        End Set
    End Property

    <System.ComponentModel.Browsable(True) _
        , System.ComponentModel.Description("Indicates whether a file's associated program will be launched when the item is activated.") _
        , System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property LaunchOnItemActivate() As Boolean
        Get
            Return Me.DirectoryListView1.LaunchOnItemActivate
        End Get
        Set(ByVal Value As Boolean)
            Me.DirectoryListView1.LaunchOnItemActivate = Value
        End Set
    End Property


#End Region

#Region " Methods "

    '=================================================================================
    '   Methods 
    '=================================================================================
    Private Sub AddFileTypes(ByVal fileTypeFilter As String)

        ' Split filter string by '|' character
        ' Create new FileType objects
        FileTypes.Clear()
        ' Parts alternate description, pattern list. For "All files  (*.*)|*.*|Image files
        ' (*.bmp, *.jpg)|*.bmp;*.jpg" there are 4 parts, so the loop below builds two FileTypes.
        Dim fileTypeList() As String = fileTypeFilter.Split("|"c)
        Dim x As Integer
        ' The bound relies on an even part count: 4 parts gives 4/2-1 = 1, so x runs 0..1. With 3
        ' parts CInt rounds 0.5 to 0 and the last part is dropped. With 5 parts it rounds 1.5 to
        ' 2, and index 5 is past the end, throwing.
        For x = 0 To CInt(fileTypeList.Length / 2 - 1)
            ' Each pattern group is split on ';', so "*.bmp;*.jpg" becomes the two-element
            ' ValueText array.
            FileTypes.Add(New FileType(fileTypeList(2 * x), fileTypeList(2 * x + 1).Split(";"c)))
        Next

        ' Add FileTypes to cbFileTypes comboBox
        Me.cbFileTypes.DataSource = Nothing
        ' Clearing DataSource first forces a rebind, since assigning the same ArrayList instance
        ' again would not count as a change. DisplayMember and ValueMember name FileType's public
        ' properties.
        Me.cbFileTypes.DisplayMember = "DisplayText"
        Me.cbFileTypes.ValueMember = "ValueText"
        Me.cbFileTypes.DataSource = FileTypes

    End Sub

#End Region

#Region " Event Handlers "

    '=================================================================================
    '   Event Handlers
    '=================================================================================
    Private Sub ToolBarBrowse_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarBrowse.ButtonClick

        ' Cases follow the buttons' positions in the toolbar, so reordering buttons changes
        ' behaviour; positions not listed, such as 2, do nothing.
        Select Case ToolBarBrowse.Buttons.IndexOf(e.Button)
            Case 0 ' Back
                Me.DirectoryListView1.DirectoryBack()
            Case 1 ' Up One Level
                Me.DirectoryListView1.DirectoryUp()
            Case 3 ' Updates
                Me.GetUpdates()
            Case 4 ' Delete 
                Me.DirectoryListView1.DeleteSelectedItems(True)
            Case 5 ' Add New Folder 
                Me.DirectoryListView1.CreateFolder()
            Case 6 ' Set View Style
                ' Cycles the view List → Details → LargeIcon → SmallIcon → List by reusing the
                ' menu handlers, which also update the check marks.
                Select Case DirectoryListView1.View
                    Case Windows.Forms.View.List
                        miViewDetails_Click(sender, e)
                    Case Windows.Forms.View.Details
                        miViewLargeIcons_Click(sender, e)
                    Case Windows.Forms.View.LargeIcon
                        miViewSmallIcons_Click(sender, e)
                    Case Windows.Forms.View.SmallIcon
                        miViewList_Click(sender, e)
                End Select
        End Select


    End Sub

    Private Sub ToolBarMain_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarMain.ButtonClick
        ' Each button navigates to GetShortCutPath's result; for My Computer and My Network Places
        ' that is a plain keyword string, not a file system path, which DirectoryNew receives as
        ' is.
        Select Case ToolBarMain.Buttons.IndexOf(e.Button)
            Case 0 ' Desktop
                DirectoryListView1.DirectoryNew(GetShortCutPath(ShortCut.Desktop))
            Case 1 ' My Documents
                DirectoryListView1.DirectoryNew(GetShortCutPath(ShortCut.MyDocuments))
            Case 2 ' My Computer
                DirectoryListView1.DirectoryNew(GetShortCutPath(ShortCut.MyComputer))
            Case 3 ' My Network Places
                DirectoryListView1.DirectoryNew(GetShortCutPath(ShortCut.MyNetworkPlaces))
            Case 4 ' My Projects
                DirectoryListView1.DirectoryNew(GetShortCutPath(ShortCut.MyProjects))
        End Select
    End Sub

    Private Sub DirectoryListView1_DirectoryChanged(ByVal sender As Object, ByVal e As OBVODEX.Net.Controls.DirectoryListView.DirectoryListViewEventArgs) Handles DirectoryListView1.DirectoryChanged
        ' Shows only the last path segment: "C:\Data\Docs" gives "Docs". For "C:\" the text after
        ' the final separator is empty, so the whole path is shown. A value with no separator,
        ' such as "MyComputer", gives LastIndexOf = -1, so the whole string is kept.
        Dim dir As String = Directory.Substring(Directory.LastIndexOf(Path.DirectorySeparatorChar) + 1)
        If String.Compare(dir, String.Empty) = 0 Then
            dir = Directory
        End If
        TextBox1.Text = dir
    End Sub

    Private Sub cmHistory_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmHistory.Popup
        ' The history menu is rebuilt on every popup so it reflects PathHistory at that moment.
        Me.cmHistory.MenuItems.Clear()
        Dim oldPaths() As String = Me.DirectoryListView1.PathHistory
        For Each s As String In oldPaths
            ' Nothing and empty history entries get no menu item; String.Compare tolerates
            ' Nothing, so evaluating both sides with And does not throw.
            If Not s Is Nothing And Not String.Compare(s, String.Empty) = 0 Then
                Dim dir As String = s.Substring(s.LastIndexOf(Path.DirectorySeparatorChar) + 1)
                If String.Compare(dir, String.Empty) = 0 Then
                    dir = s
                End If
                Me.cmHistory.MenuItems.Add(dir, AddressOf HistoryMenuItemClicked)
            End If
        Next

    End Sub

    Private Sub HistoryMenuItemClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim menuItem As MenuItem = CType(sender, MenuItem)
        ' The menu position is passed as the history index; it lines up with PathHistory only when
        ' no earlier entry was skipped in cmHistory_Popup.
        Me.DirectoryListView1.DirectoryHistoryJump(menuItem.Index)
    End Sub

    Private Sub miViewList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miViewList.Click
        ' Only NewView is read by ViewChanged; the current view is recorded as the old value.
        Dim args As New ViewChangedEventArgs(Me.DirectoryListView1.View, Windows.Forms.View.List)
        ViewChanged(sender, args)
    End Sub
    Private Sub miViewDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miViewDetails.Click
        Dim args As New ViewChangedEventArgs(Me.DirectoryListView1.View, Windows.Forms.View.Details)
        ViewChanged(sender, args)
    End Sub
    Private Sub miViewLargeIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miViewLargeIcons.Click
        Dim args As New ViewChangedEventArgs(Me.DirectoryListView1.View, Windows.Forms.View.LargeIcon)
        ViewChanged(sender, args)
    End Sub
    Private Sub miViewSmallIcons_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miViewSmallIcons.Click
        Dim args As New ViewChangedEventArgs(Me.DirectoryListView1.View, Windows.Forms.View.SmallIcon)
        ViewChanged(sender, args)
    End Sub

    Private Sub cbFileTypes_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbFileTypes.SelectionChangeCommitted
        ' SelectionChangeCommitted is raised only for user choices, so the programmatic rebind in
        ' AddFileTypes does not re-enter this handler.
        Me.CurrentFileTypeIndex = Me.cbFileTypes.SelectedIndex
    End Sub

    Private Sub ViewChanged(ByRef sender As Object, ByVal e As ViewChangedEventArgs)
        ' Applies the view first, then clears all four check marks and checks just the one that
        ' matches NewView, so exactly one view item stays checked.
        Me.DirectoryListView1.View = e.NewView

        ' Uncheck menuItems
        Me.miViewList.Checked = False
        Me.miViewDetails.Checked = False
        Me.miViewLargeIcons.Checked = False
        Me.miViewSmallIcons.Checked = False

        ' Check active menuItem
        Select Case e.NewView
            Case Windows.Forms.View.Details
                miViewDetails.Checked = True
            Case Windows.Forms.View.LargeIcon
                miViewLargeIcons.Checked = True
            Case Windows.Forms.View.List
                miViewList.Checked = True
            Case Windows.Forms.View.SmallIcon
                miViewSmallIcons.Checked = True
        End Select
    End Sub


#End Region

    Public Enum ShortCut
        Desktop
        MyDocuments
        MyComputer
        MyNetworkPlaces
        MyProjects
    End Enum


    '=================================================================================
    '  GetShortCutPath returns the full absolute path to the specified Shortcut
    '=================================================================================
    Public Function GetShortCutPath(ByVal shortCut As ShortCut) As String
        ' Desktop and My Documents come from Environment.GetFolderPath, MyProjects from the
        ' _projectPath field, and the other two are fixed keywords. An integer outside the enum's
        ' values falls to Case Else and returns "Else".
        Select Case shortCut
            Case ShortCut.Desktop
                Return System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory)
            Case ShortCut.MyComputer
                Return "MyComputer"
            Case ShortCut.MyDocuments
                Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Case ShortCut.MyNetworkPlaces
                Return "MyNetworkPlaces"
            Case ShortCut.MyProjects
                Return Me._projectPath
            Case Else
                Return "Else"
        End Select
    End Function

    Private Sub GetUpdates()
        Dim url As String = "http://www.vendor-updates.example"
        Try
            ' Process.Start hands the address to the shell, which opens it in the default handler;
            ' any exception is swallowed, so a failure simply does nothing.
            System.Diagnostics.Process.Start(url)
        Catch
        End Try
    End Sub

#Region " Listview Event Handlers "

    ''' <summary>
    ''' The handlers in this region only re-raise list view events under the control's own event
    ''' names, so hosts can subscribe without reaching into the inner ListView property.
    ''' </summary>
    Private Sub DirectoryListView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirectoryListView1.Click
        RaiseEvent FileExplorerItemClick(sender, e)
    End Sub

    Private Sub DirectoryListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirectoryListView1.DoubleClick
        RaiseEvent FileExplorerItemDoubleClick(sender, e)
    End Sub

    Private Sub DirectoryListView1_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirectoryListView1.ItemActivate
        RaiseEvent FileExplorerItemActivate(sender, e)
    End Sub

    Private Sub DirectoryListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirectoryListView1.SelectedIndexChanged
        RaiseEvent FileExplorerSelectedIndexChanged(sender, e)
    End Sub

    Private Sub DirectoryListView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles DirectoryListView1.ItemDrag
        RaiseEvent FileExplorerItemDrag(sender, e)
    End Sub

    Private Sub DirectoryListView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DirectoryListView1.DragDrop
        RaiseEvent FileExplorerDragDrop(sender, e)
    End Sub

    Private Sub DirectoryListView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DirectoryListView1.DragEnter
        RaiseEvent FileExplorerDragEnter(sender, e)
    End Sub

    Private Sub DirectoryListView1_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles DirectoryListView1.DragLeave
        RaiseEvent FileExplorerDragLeave(sender, e)
    End Sub

    Private Sub DirectoryListView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles DirectoryListView1.DragOver
        RaiseEvent FileExplorerDragOver(sender, e)
    End Sub

    Private Sub DirectoryListView1_GiveFeedback(ByVal sender As Object, ByVal e As System.Windows.Forms.GiveFeedbackEventArgs) Handles DirectoryListView1.GiveFeedback
        RaiseEvent FileExplorerGiveFeedBack(sender, e)
    End Sub

#End Region

#Region " Class FileType "

    '=================================================================================
    '  CLASS FileType
    '    Holds file type information, used to add items to the cbFileTypes combobox. 
    '=================================================================================
    Public Class FileType
        Private _displayText As String
        ''' <summary>
        ''' Holds the pattern array passed to the constructor as is; it is what gets pushed to
        ''' DirectoryListView1.FileTypes.
        ''' </summary>
        Private _valueText() As String

        Public Sub New(ByVal displayText As String, ByVal ValueText() As String)
            Me._displayText = displayText
            Me._valueText = ValueText
        End Sub

        ''' <summary>
        ''' DisplayText and ValueText must remain public properties with these names because the
        ''' combobox binds to them by name through DisplayMember and ValueMember.
        ''' </summary>
        Public ReadOnly Property DisplayText() As String
            Get
                Return _displayText
            End Get
        End Property

        Public ReadOnly Property ValueText() As String()
            Get
                Return _valueText
            End Get
        End Property

    End Class

#End Region

End Class
