Partial Class FileExplorer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FileExplorer))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.ToolBarBrowse = New System.Windows.Forms.ToolBar()
        Me.tbtnBack = New System.Windows.Forms.ToolBarButton()
        Me.cmHistory = New System.Windows.Forms.ContextMenu()
        Me.tbtnUpLevel = New System.Windows.Forms.ToolBarButton()
        Me.tbtnSeperator1 = New System.Windows.Forms.ToolBarButton()
        Me.tbtnSearchWeb = New System.Windows.Forms.ToolBarButton()
        Me.tbtnDelete = New System.Windows.Forms.ToolBarButton()
        Me.tbtnCreateNewFolder = New System.Windows.Forms.ToolBarButton()
        Me.tbtnViews = New System.Windows.Forms.ToolBarButton()
        Me.cmViews = New System.Windows.Forms.ContextMenu()
        Me.miViewList = New System.Windows.Forms.MenuItem()
        Me.miViewDetails = New System.Windows.Forms.MenuItem()
        Me.miViewLargeIcons = New System.Windows.Forms.MenuItem()
        Me.miViewSmallIcons = New System.Windows.Forms.MenuItem()
        Me.ImageListBrowse = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel7 = New System.Windows.Forms.Panel()
        Me.ToolBarMain = New System.Windows.Forms.ToolBar()
        Me.tbtnDesktop = New System.Windows.Forms.ToolBarButton()
        Me.tbtnMyDocuments = New System.Windows.Forms.ToolBarButton()
        Me.tbtnMyComputer = New System.Windows.Forms.ToolBarButton()
        Me.tbtnNetworkPlaces = New System.Windows.Forms.ToolBarButton()
        Me.tbtnProject = New System.Windows.Forms.ToolBarButton()
        Me.ImageListMain = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.lblFileTypes = New System.Windows.Forms.Label()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.DirectoryListView1 = New OBVODEX.Net.Controls.DirectoryListView()
        Me.cbFileTypes = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel5, Me.Panel6})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(648, 32)
        Me.Panel1.TabIndex = 1
        '
        'Panel5
        '
        Me.Panel5.Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBox1})
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(416, 32)
        Me.Panel5.TabIndex = 0
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.Color.White
        Me.TextBox1.Enabled = False
        Me.TextBox1.ForeColor = System.Drawing.Color.Black
        Me.TextBox1.Location = New System.Drawing.Point(100, 8)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(312, 20)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.Text = ""
        '
        'Panel6
        '
        Me.Panel6.Controls.AddRange(New System.Windows.Forms.Control() {Me.ToolBarBrowse})
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel6.Location = New System.Drawing.Point(416, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(232, 32)
        Me.Panel6.TabIndex = 1
        '
        'ToolBarBrowse
        '
        Me.ToolBarBrowse.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBarBrowse.AutoSize = False
        Me.ToolBarBrowse.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbtnBack, Me.tbtnUpLevel, Me.tbtnSeperator1, Me.tbtnSearchWeb, Me.tbtnDelete, Me.tbtnCreateNewFolder, Me.tbtnViews})
        Me.ToolBarBrowse.ButtonSize = New System.Drawing.Size(23, 23)
        Me.ToolBarBrowse.Divider = False
        Me.ToolBarBrowse.DropDownArrows = True
        Me.ToolBarBrowse.ImageList = Me.ImageListBrowse
        Me.ToolBarBrowse.Name = "ToolBarBrowse"
        Me.ToolBarBrowse.ShowToolTips = True
        Me.ToolBarBrowse.Size = New System.Drawing.Size(232, 39)
        Me.ToolBarBrowse.TabIndex = 0
        '
        'tbtnBack
        '
        Me.tbtnBack.DropDownMenu = Me.cmHistory
        Me.tbtnBack.ImageIndex = 0
        Me.tbtnBack.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbtnBack.ToolTipText = "Back"
        '
        'tbtnUpLevel
        '
        Me.tbtnUpLevel.ImageIndex = 1
        Me.tbtnUpLevel.ToolTipText = "Up One Level"
        '
        'tbtnSeperator1
        '
        Me.tbtnSeperator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'tbtnSearchWeb
        '
        Me.tbtnSearchWeb.ImageIndex = 2
        Me.tbtnSearchWeb.ToolTipText = "Search the Web"
        '
        'tbtnDelete
        '
        Me.tbtnDelete.Enabled = False
        Me.tbtnDelete.ImageIndex = 3
        Me.tbtnDelete.ToolTipText = "Delete - not currently supported"
        '
        'tbtnCreateNewFolder
        '
        Me.tbtnCreateNewFolder.ImageIndex = 4
        Me.tbtnCreateNewFolder.ToolTipText = "Create New Folder"
        '
        'tbtnViews
        '
        Me.tbtnViews.DropDownMenu = Me.cmViews
        Me.tbtnViews.ImageIndex = 5
        Me.tbtnViews.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.tbtnViews.ToolTipText = "Views"
        '
        'cmViews
        '
        Me.cmViews.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.miViewList, Me.miViewDetails, Me.miViewLargeIcons, Me.miViewSmallIcons})
        '
        'miViewList
        '
        Me.miViewList.Index = 0
        Me.miViewList.Text = "List"
        '
        'miViewDetails
        '
        Me.miViewDetails.Checked = True
        Me.miViewDetails.DefaultItem = True
        Me.miViewDetails.Index = 1
        Me.miViewDetails.Text = "Details"
        '
        'miViewLargeIcons
        '
        Me.miViewLargeIcons.Index = 2
        Me.miViewLargeIcons.Text = "Large icons"
        '
        'miViewSmallIcons
        '
        Me.miViewSmallIcons.Index = 3
        Me.miViewSmallIcons.Text = "Small icons"
        '
        'ImageListBrowse
        '
        Me.ImageListBrowse.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ImageListBrowse.ImageSize = New System.Drawing.Size(23, 23)
        Me.ImageListBrowse.ImageStream = CType(resources.GetObject("ImageListBrowse.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListBrowse.TransparentColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(192, Byte), CType(0, Byte))
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.Panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel7})
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.DockPadding.Top = 4
        Me.Panel2.Location = New System.Drawing.Point(0, 32)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(96, 464)
        Me.Panel2.TabIndex = 2
        '
        'Panel7
        '
        Me.Panel7.BackColor = System.Drawing.Color.White
        Me.Panel7.Controls.AddRange(New System.Windows.Forms.Control() {Me.ToolBarMain})
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel7.Location = New System.Drawing.Point(0, 4)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(96, 460)
        Me.Panel7.TabIndex = 1
        '
        'ToolBarMain
        '
        Me.ToolBarMain.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.ToolBarMain.AutoSize = False
        Me.ToolBarMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ToolBarMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbtnDesktop, Me.tbtnMyDocuments, Me.tbtnMyComputer, Me.tbtnNetworkPlaces, Me.tbtnProject})
        Me.ToolBarMain.ButtonSize = New System.Drawing.Size(85, 85)
        Me.ToolBarMain.Divider = False
        Me.ToolBarMain.Dock = System.Windows.Forms.DockStyle.Left
        Me.ToolBarMain.DropDownArrows = True
        Me.ToolBarMain.ImageList = Me.ImageListMain
        Me.ToolBarMain.Name = "ToolBarMain"
        Me.ToolBarMain.ShowToolTips = True
        Me.ToolBarMain.Size = New System.Drawing.Size(96, 460)
        Me.ToolBarMain.TabIndex = 0
        '
        'tbtnDesktop
        '
        Me.tbtnDesktop.ImageIndex = 0
        Me.tbtnDesktop.ToolTipText = "Desktop"
        '
        'tbtnMyDocuments
        '
        Me.tbtnMyDocuments.ImageIndex = 2
        Me.tbtnMyDocuments.ToolTipText = "MyDocuments"
        '
        'tbtnMyComputer
        '
        Me.tbtnMyComputer.ImageIndex = 1
        Me.tbtnMyComputer.ToolTipText = "My Computer"
        '
        'tbtnNetworkPlaces
        '
        Me.tbtnNetworkPlaces.ImageIndex = 3
        Me.tbtnNetworkPlaces.ToolTipText = "My Network Places"
        Me.tbtnNetworkPlaces.Visible = False
        '
        'tbtnProject
        '
        Me.tbtnProject.ImageIndex = 4
        Me.tbtnProject.ToolTipText = "OBVODEX Virtual Project Folder"
        '
        'ImageListMain
        '
        Me.ImageListMain.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ImageListMain.ImageSize = New System.Drawing.Size(85, 85)
        Me.ImageListMain.ImageStream = CType(resources.GetObject("ImageListMain.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListMain.TransparentColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(192, Byte), CType(0, Byte))
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.SystemColors.Control
        Me.Panel3.Controls.AddRange(New System.Windows.Forms.Control() {Me.cbFileTypes, Me.lblFileTypes})
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel3.Location = New System.Drawing.Point(96, 456)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(552, 40)
        Me.Panel3.TabIndex = 3
        '
        'lblFileTypes
        '
        Me.lblFileTypes.Location = New System.Drawing.Point(8, 13)
        Me.lblFileTypes.Name = "lblFileTypes"
        Me.lblFileTypes.Size = New System.Drawing.Size(80, 16)
        Me.lblFileTypes.TabIndex = 1
        Me.lblFileTypes.Text = "Files of type:"
        '
        'Panel4
        '
        Me.Panel4.Controls.AddRange(New System.Windows.Forms.Control() {Me.DirectoryListView1})
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.DockPadding.Bottom = 4
        Me.Panel4.DockPadding.Left = 4
        Me.Panel4.DockPadding.Top = 4
        Me.Panel4.Location = New System.Drawing.Point(96, 32)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(552, 424)
        Me.Panel4.TabIndex = 5
        '
        'DirectoryListView1
        '
        Me.DirectoryListView1.AllowDrop = True
        Me.DirectoryListView1.BackColor = System.Drawing.Color.White
        Me.DirectoryListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DirectoryListView1.FileTypes = New String() {"*.*", Nothing, Nothing, Nothing, Nothing}
        Me.DirectoryListView1.ForeColor = System.Drawing.Color.Black
        Me.DirectoryListView1.LabelEdit = True
        Me.DirectoryListView1.LaunchOnItemActivate = False
        Me.DirectoryListView1.Location = New System.Drawing.Point(4, 4)
        Me.DirectoryListView1.Name = "DirectoryListView1"
        Me.DirectoryListView1.OwnerHandleWatch = False
        Me.DirectoryListView1.Size = New System.Drawing.Size(548, 416)
        Me.DirectoryListView1.TabIndex = 0
        Me.DirectoryListView1.WatchFileSystem = True
        Me.DirectoryListView1.WatchFilter = "*.*"
        Me.DirectoryListView1.WatchSubdirectories = False
        '
        'cbFileTypes
        '
        Me.cbFileTypes.BackColor = System.Drawing.Color.White
        Me.cbFileTypes.ForeColor = System.Drawing.Color.Black
        Me.cbFileTypes.Location = New System.Drawing.Point(104, 8)
        Me.cbFileTypes.Name = "cbFileTypes"
        Me.cbFileTypes.Size = New System.Drawing.Size(256, 21)
        Me.cbFileTypes.TabIndex = 2
        '
        'FileExplorer
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel4, Me.Panel3, Me.Panel2, Me.Panel1})
        Me.Name = "FileExplorer"
        Me.Size = New System.Drawing.Size(648, 496)
        Me.Panel1.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents ImageListMain As System.Windows.Forms.ImageList
    Friend WithEvents ToolBarMain As System.Windows.Forms.ToolBar
    Friend WithEvents ImageListBrowse As System.Windows.Forms.ImageList
    Friend WithEvents cmHistory As System.Windows.Forms.ContextMenu
    Friend WithEvents tbtnBack As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnUpLevel As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnSeperator1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBarBrowse As System.Windows.Forms.ToolBar
    Friend WithEvents tbtnSearchWeb As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents DirectoryListView1 As OBVODEX.Net.Controls.DirectoryListView
    Friend WithEvents cbFileTypes As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents lblFileTypes As System.Windows.Forms.Label
    Friend WithEvents tbtnDesktop As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnMyComputer As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnMyDocuments As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnNetworkPlaces As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnViews As System.Windows.Forms.ToolBarButton
    Friend WithEvents cmViews As System.Windows.Forms.ContextMenu
    Friend WithEvents miViewList As System.Windows.Forms.MenuItem
    Friend WithEvents miViewDetails As System.Windows.Forms.MenuItem
    Friend WithEvents miViewLargeIcons As System.Windows.Forms.MenuItem
    Friend WithEvents miViewSmallIcons As System.Windows.Forms.MenuItem
    Friend WithEvents tbtnCreateNewFolder As System.Windows.Forms.ToolBarButton
    Friend WithEvents tbtnProject As System.Windows.Forms.ToolBarButton

End Class
