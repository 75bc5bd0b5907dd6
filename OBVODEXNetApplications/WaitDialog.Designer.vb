Partial Public Class WaitDialog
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

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents pbAnimation As System.Windows.Forms.PictureBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pbAnimation = New System.Windows.Forms.PictureBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'pbAnimation
        '
        Me.pbAnimation.Location = New System.Drawing.Point(0, 8)
        Me.pbAnimation.Name = "pbAnimation"
        Me.pbAnimation.Size = New System.Drawing.Size(128, 88)
        Me.pbAnimation.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.pbAnimation.TabIndex = 0
        Me.pbAnimation.TabStop = False
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(136, 24)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(168, 56)
        Me.lblMessage.TabIndex = 1
        Me.lblMessage.Text = "Please wait while that operation is completed..."
        '
        'WaitDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(314, 102)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMessage, Me.pbAnimation})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WaitDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Please wait..."
        Me.ResumeLayout(False)

    End Sub

End Class
