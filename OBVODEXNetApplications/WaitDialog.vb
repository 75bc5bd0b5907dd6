' Sets up a wait form whose animation, message and title depend on the operation under way. The
' constructors load GIF animations embedded in the assembly that calls them. The Load handler
' takes the window icon from this form's own assembly.
Option Explicit On 

Imports System.Reflection
Imports System.Windows.Forms

Partial Public Class WaitDialog

    Public Sub New()
        MyBase.New()
        Me.InitializeComponent()

        ' The GIF must be embedded in the calling assembly under this exact name; the message and
        ' title keep their designer text.
        Dim callingAssembly As Assembly = System.Reflection.Assembly.GetCallingAssembly()
        Me.pbAnimation.Image = System.Drawing.Image.FromStream(callingAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.clock1-b.gif"))
    End Sub

    Public Sub New(ByVal dialogType As WaitDialogType)
        MyBase.New()

        Me.InitializeComponent()

        Dim callingAssembly As Assembly = System.Reflection.Assembly.GetCallingAssembly()

        ' A dialog type that matches no case keeps the designer's image, message and title.
        Select Case dialogType
            Case WaitDialogType.Zipping
                Me.pbAnimation.Image = System.Drawing.Image.FromStream(callingAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.Strange_counter.gif"))
                Me.lblMessage.Text = "Please wait while the dvtzip file is created..."
                Me.Text = "Creating dvtzip file..."
            Case WaitDialogType.Unzipping
                Me.pbAnimation.Image = System.Drawing.Image.FromStream(callingAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.Pages_turn.gif"))
                Me.lblMessage.Text = "Please wait while the dvtzip file contents are extracted..."
                Me.Text = "Extracting dvtzip contents..."
            Case WaitDialogType.LaunchingIntellect
                Me.pbAnimation.Image = System.Drawing.Image.FromStream(callingAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.clock1-b.gif"))
                Me.lblMessage.Text = "Please wait while Intellect is initialized..."
                Me.Text = "Launching Intellect..."
            Case WaitDialogType.LaunchingEM
                Me.pbAnimation.Image = System.Drawing.Image.FromStream(callingAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.clock1-b.gif"))
                Me.lblMessage.Text = "Please wait while the Emulator Manager is initialized..."
                Me.Text = "Launching Emulator Manager..."
        End Select
    End Sub

    Private Sub WaitDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The icon is loaded each time the form loads, from the assembly that contains this form,
        ' which may not be the one the constructors read from.
        Dim thisAssembly As Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Me.Icon = New System.Drawing.Icon(thisAssembly.GetManifestResourceStream("OBVODEX.Net.Applications.icon.ico"))
    End Sub
End Class
