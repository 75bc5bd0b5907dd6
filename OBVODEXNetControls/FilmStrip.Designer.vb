Partial Class FilmStrip
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'FilmStrip overrides dispose to clean up the component list.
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
        Me.TrackBar1 = New System.Windows.Forms.TrackBar
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnScrollRight = New System.Windows.Forms.Button
        Me.btnScrollLeft = New System.Windows.Forms.Button
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TrackBar1
        '
        Me.TrackBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBar1.AutoSize = False
        Me.TrackBar1.BackColor = System.Drawing.SystemColors.Control
        Me.TrackBar1.LargeChange = 20
        Me.TrackBar1.Location = New System.Drawing.Point(56, 64)
        Me.TrackBar1.Maximum = 1000
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(256, 45)
        Me.TrackBar1.TabIndex = 0
        Me.TrackBar1.TickStyle = System.Windows.Forms.TickStyle.None
        Me.TrackBar1.Value = 500
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(368, 64)
        Me.Panel1.TabIndex = 1
        '
        'btnScrollRight
        '
        Me.btnScrollRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnScrollRight.Location = New System.Drawing.Point(304, 64)
        Me.btnScrollRight.Name = "btnScrollRight"
        Me.btnScrollRight.Size = New System.Drawing.Size(16, 24)
        Me.btnScrollRight.TabIndex = 2
        '
        'btnScrollLeft
        '
        Me.btnScrollLeft.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnScrollLeft.Location = New System.Drawing.Point(48, 64)
        Me.btnScrollLeft.Name = "btnScrollLeft"
        Me.btnScrollLeft.Size = New System.Drawing.Size(16, 24)
        Me.btnScrollLeft.TabIndex = 2
        '
        'FilmStrip
        '
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnScrollLeft, Me.btnScrollRight, Me.TrackBar1, Me.Panel1})
        Me.Name = "FilmStrip"
        Me.Size = New System.Drawing.Size(368, 88)
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region "Controls"

    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents btnScrollLeft As System.Windows.Forms.Button
    Friend WithEvents btnScrollRight As System.Windows.Forms.Button

    Friend WithEvents Panel1 As System.Windows.Forms.Panel

#End Region

End Class
