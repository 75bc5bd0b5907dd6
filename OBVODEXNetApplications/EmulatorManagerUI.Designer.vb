Partial Class EmulatorManagerUI
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
    Friend WithEvents chVersion As System.Windows.Forms.ColumnHeader
    Friend WithEvents chName As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvSystemFile As OBVODEX.Net.Controls.OBVODEXListView
    Friend WithEvents shcbInstalledVersions As OBVODEX.Net.Controls.ShComboBox
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
    Friend WithEvents timerLoadDelay As System.Windows.Forms.Timer
    Friend WithEvents pbRecycle As System.Windows.Forms.PictureBox
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents tt1 As System.Windows.Forms.ToolTip
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents chkFileDoubleClick As System.Windows.Forms.CheckBox
    Friend WithEvents chkFilmStrip As System.Windows.Forms.CheckBox
    Friend WithEvents chImgColorType As System.Windows.Forms.ColumnHeader
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents chImgSize As System.Windows.Forms.ColumnHeader
    Friend WithEvents chImgFormat As System.Windows.Forms.ColumnHeader
    Friend WithEvents chImgName As System.Windows.Forms.ColumnHeader
    Friend WithEvents sbBottom As System.Windows.Forms.StatusBar
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents FilmStrip1 As OBVODEX.Net.Controls.FilmStrip
    Friend WithEvents FileExplorer1 As OBVODEX.Net.Controls.FileExplorer
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents lvImages As System.Windows.Forms.ListView
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents btnStartEmulator As System.Windows.Forms.Button
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents cbAutoSelect As System.Windows.Forms.CheckBox
    Friend WithEvents chCamera As System.Windows.Forms.ColumnHeader
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(EmulatorManagerUI))
        Me.sbBottom = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.btnStartEmulator = New System.Windows.Forms.Button
        Me.cbAutoSelect = New System.Windows.Forms.CheckBox
        Me.lvImages = New System.Windows.Forms.ListView
        Me.chImgName = New System.Windows.Forms.ColumnHeader
        Me.chImgFormat = New System.Windows.Forms.ColumnHeader
        Me.chImgSize = New System.Windows.Forms.ColumnHeader
        Me.chImgColorType = New System.Windows.Forms.ColumnHeader
        Me.chkFileDoubleClick = New System.Windows.Forms.CheckBox
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkFilmStrip = New System.Windows.Forms.CheckBox
        Me.shcbInstalledVersions = New OBVODEX.Net.Controls.ShComboBox
        Me.pbRecycle = New System.Windows.Forms.PictureBox
        Me.FilmStrip1 = New OBVODEX.Net.Controls.FilmStrip
        Me.lvSystemFile = New OBVODEX.Net.Controls.OBVODEXListView
        Me.chName = New System.Windows.Forms.ColumnHeader
        Me.chVersion = New System.Windows.Forms.ColumnHeader
        Me.chCamera = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader7 = New System.Windows.Forms.ColumnHeader
        Me.FileExplorer1 = New OBVODEX.Net.Controls.FileExplorer
        Me.tt1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.timerLoadDelay = New System.Windows.Forms.Timer(Me.components)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'sbBottom
        '
        Me.sbBottom.Location = New System.Drawing.Point(0, 511)
        Me.sbBottom.Name = "sbBottom"
        Me.sbBottom.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.sbBottom.ShowPanels = True
        Me.sbBottom.Size = New System.Drawing.Size(1016, 32)
        Me.sbBottom.TabIndex = 5
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.StatusBarPanel1.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.StatusBarPanel1.MinWidth = 50
        Me.StatusBarPanel1.Text = " Current status:"
        Me.StatusBarPanel1.ToolTipText = "hello"
        Me.StatusBarPanel1.Width = 91
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.MinWidth = 100
        Me.StatusBarPanel2.Width = 200
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem3, Me.MenuItem5, Me.MenuItem6, Me.MenuItem7, Me.MenuItem8})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem4})
        Me.MenuItem1.Text = "File"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "&New"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 1
        Me.MenuItem4.Text = "&Close"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem12})
        Me.MenuItem3.Text = "Edit"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 0
        Me.MenuItem12.Text = "&Options..."
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 2
        Me.MenuItem5.Text = "View"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 3
        Me.MenuItem6.Text = "Project"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 4
        Me.MenuItem7.Text = "Window"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 5
        Me.MenuItem8.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem9, Me.MenuItem10})
        Me.MenuItem8.Text = "Help"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 0
        Me.MenuItem9.Text = "About..."
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 1
        Me.MenuItem10.Text = "Help"
        '
        'btnStartEmulator
        '
        Me.btnStartEmulator.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.btnStartEmulator.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.btnStartEmulator.Image = CType(resources.GetObject("btnStartEmulator.Image"), System.Drawing.Bitmap)
        Me.btnStartEmulator.Location = New System.Drawing.Point(0, 432)
        Me.btnStartEmulator.Name = "btnStartEmulator"
        Me.btnStartEmulator.Size = New System.Drawing.Size(96, 46)
        Me.btnStartEmulator.TabIndex = 7
        '
        'cbAutoSelect
        '
        Me.cbAutoSelect.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.cbAutoSelect.Location = New System.Drawing.Point(104, 432)
        Me.cbAutoSelect.Name = "cbAutoSelect"
        Me.cbAutoSelect.Size = New System.Drawing.Size(123, 18)
        Me.cbAutoSelect.TabIndex = 8
        Me.cbAutoSelect.Text = "Auto-select version"
        '
        'lvImages
        '
        Me.lvImages.Alignment = System.Windows.Forms.ListViewAlignment.Left
        Me.lvImages.AllowDrop = True
        Me.lvImages.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lvImages.AutoArrange = False
        Me.lvImages.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chImgName, Me.chImgFormat, Me.chImgSize, Me.chImgColorType})
        Me.lvImages.LabelWrap = False
        Me.lvImages.Location = New System.Drawing.Point(0, 124)
        Me.lvImages.Name = "lvImages"
        Me.lvImages.Size = New System.Drawing.Size(422, 208)
        Me.lvImages.TabIndex = 0
        Me.lvImages.View = System.Windows.Forms.View.Details
        '
        'chImgName
        '
        Me.chImgName.Text = "Image Name"
        Me.chImgName.Width = 150
        '
        'chImgFormat
        '
        Me.chImgFormat.Text = "Format"
        Me.chImgFormat.Width = 50
        '
        'chImgSize
        '
        Me.chImgSize.Text = "Size"
        Me.chImgSize.Width = 85
        '
        'chImgColorType
        '
        Me.chImgColorType.Text = "Color Type"
        Me.chImgColorType.Width = 175
        '
        'chkFileDoubleClick
        '
        Me.chkFileDoubleClick.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.chkFileDoubleClick.Checked = True
        Me.chkFileDoubleClick.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFileDoubleClick.Location = New System.Drawing.Point(0, 16)
        Me.chkFileDoubleClick.Name = "chkFileDoubleClick"
        Me.chkFileDoubleClick.Size = New System.Drawing.Size(128, 18)
        Me.chkFileDoubleClick.TabIndex = 15
        Me.chkFileDoubleClick.Text = "Add on double click"
        Me.chkFileDoubleClick.Visible = False
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(576, 0)
        Me.Splitter1.MinExtra = 314
        Me.Splitter1.MinSize = 441
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(9, 511)
        Me.Splitter1.TabIndex = 19
        Me.Splitter1.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.chkFilmStrip, Me.cbAutoSelect, Me.shcbInstalledVersions, Me.lvImages, Me.btnStartEmulator, Me.pbRecycle, Me.FilmStrip1, Me.lvSystemFile, Me.chkFileDoubleClick})
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(585, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(431, 511)
        Me.Panel1.TabIndex = 21
        '
        'chkFilmStrip
        '
        Me.chkFilmStrip.Checked = True
        Me.chkFilmStrip.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFilmStrip.Location = New System.Drawing.Point(320, 412)
        Me.chkFilmStrip.Name = "chkFilmStrip"
        Me.chkFilmStrip.Size = New System.Drawing.Size(88, 16)
        Me.chkFilmStrip.TabIndex = 25
        Me.chkFilmStrip.Text = "Update me!"
        Me.chkFilmStrip.Visible = False
        '
        'shcbInstalledVersions
        '
        Me.shcbInstalledVersions.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left)
        Me.shcbInstalledVersions.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.shcbInstalledVersions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.shcbInstalledVersions.Location = New System.Drawing.Point(104, 456)
        Me.shcbInstalledVersions.Name = "shcbInstalledVersions"
        Me.shcbInstalledVersions.Size = New System.Drawing.Size(187, 21)
        Me.shcbInstalledVersions.TabIndex = 22
        Me.shcbInstalledVersions.Visible = False
        '
        'pbRecycle
        '
        Me.pbRecycle.Anchor = (System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right)
        Me.pbRecycle.Image = CType(resources.GetObject("pbRecycle.Image"), System.Drawing.Bitmap)
        Me.pbRecycle.Location = New System.Drawing.Point(376, 348)
        Me.pbRecycle.Name = "pbRecycle"
        Me.pbRecycle.Size = New System.Drawing.Size(50, 54)
        Me.pbRecycle.TabIndex = 24
        Me.pbRecycle.TabStop = False
        '
        'FilmStrip1
        '
        Me.FilmStrip1.Anchor = ((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.FilmStrip1.AutoImageSize = True
        Me.FilmStrip1.BackColor = System.Drawing.SystemColors.Control
        Me.FilmStrip1.ImageSeperation = 10
        Me.FilmStrip1.Location = New System.Drawing.Point(0, 336)
        Me.FilmStrip1.Name = "FilmStrip1"
        Me.FilmStrip1.NonselectedHighlightColor = System.Drawing.Color.Black
        Me.FilmStrip1.ScrollBarAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.FilmStrip1.ScrollBarVisible = True
        Me.FilmStrip1.ScrollButtonsVisible = False
        Me.FilmStrip1.SelectedHighlightColor = System.Drawing.Color.Blue
        Me.FilmStrip1.Size = New System.Drawing.Size(376, 96)
        Me.FilmStrip1.StripBackColor = System.Drawing.SystemColors.Control
        Me.FilmStrip1.StripBorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FilmStrip1.TabIndex = 0
        Me.FilmStrip1.UseFilmBorder = True
        '
        'lvSystemFile
        '
        Me.lvSystemFile.Alignment = System.Windows.Forms.ListViewAlignment.Left
        Me.lvSystemFile.AllowDrop = True
        Me.lvSystemFile.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.lvSystemFile.AutoArrange = False
        Me.lvSystemFile.BackColor = System.Drawing.Color.White
        Me.lvSystemFile.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chName, Me.chVersion, Me.chCamera})
        Me.lvSystemFile.LabelWrap = False
        Me.lvSystemFile.Location = New System.Drawing.Point(0, 36)
        Me.lvSystemFile.Name = "lvSystemFile"
        Me.lvSystemFile.Size = New System.Drawing.Size(422, 84)
        Me.lvSystemFile.TabIndex = 23
        Me.lvSystemFile.View = System.Windows.Forms.View.Details
        '
        'chName
        '
        Me.chName.Text = "System File Name"
        Me.chName.Width = 194
        '
        'chVersion
        '
        Me.chVersion.Text = "Software Version"
        Me.chVersion.Width = 100
        '
        'chCamera
        '
        Me.chCamera.Text = "Camera"
        Me.chCamera.Width = 75
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Name"
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Version"
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "System Type"
        Me.ColumnHeader7.Width = 284
        '
        'FileExplorer1
        '
        Me.FileExplorer1.AllowDrop = True
        Me.FileExplorer1.Dock = System.Windows.Forms.DockStyle.Left
        Me.FileExplorer1.DockPadding.Left = 7
        Me.FileExplorer1.FileTypeFilter = "All files  (*.*)|*.*"
        Me.FileExplorer1.Name = "FileExplorer1"
        Me.FileExplorer1.ProjectPath = ""
        Me.FileExplorer1.Size = New System.Drawing.Size(576, 511)
        Me.FileExplorer1.TabIndex = 26
        Me.FileExplorer1.View = System.Windows.Forms.View.Details
        '
        'tt1
        '
        Me.tt1.ShowAlways = True
        '
        'EmulatorManagerUI
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1016, 543)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Panel1, Me.Splitter1, Me.FileExplorer1, Me.sbBottom})
        Me.MaximumSize = New System.Drawing.Size(1024, 598)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(800, 400)
        Me.Name = "EmulatorManagerUI"
        Me.Text = "OBVODEX Intellect Emulator Manager"
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
