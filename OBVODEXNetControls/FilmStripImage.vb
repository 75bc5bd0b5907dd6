' A Panel that hosts a hand-cursor PictureBox showing a copy of a supplied image, centred in the
' panel. The constructor shrinks large images into a 256-pixel thumbnail, takes ownership of the
' original by disposing it, and sizes the picture box before centring it. The picture box
' stretches its image to its own size. Clicks and double-clicks on the picture box are raised
' again as the panel's own events. Each layout pass calls OnResizeImage.
Imports System.Drawing.Drawing2D
Imports System.ComponentModel 
Imports System.Windows.Forms

<ToolboxItem(False)> _
Partial Public Class FilmStripImage
    Inherits Panel

#Region "Properties"

    ''' <summary>
    ''' Upper bound, in pixels, for the longer side of the stored bitmap.
    ''' </summary>
    Private maxSize As Integer = 256

    Private WithEvents picture As PictureBox

    Private _selected As Boolean
    Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            _selected = Value
        End Set
    End Property

    Private _imageWidth As Integer
    Private _imageHeight As Integer
    Property Image() As Image
        Get
            Return picture.Image
        End Get
        Set(ByVal value As Image)
            picture.Image = value
        End Set
    End Property

    ''' <summary>
    ''' The setter also caches the new width and height in the private fields, while ImageWidth and
    ''' ImageHeight read the picture box directly.
    ''' </summary>
    Property ImageSize() As Size
        Get
            Return picture.Size
        End Get
        Set(ByVal Value As Size)
            picture.Size = Value
            _imageWidth = picture.Width
            _imageHeight = picture.Height
        End Set
    End Property

    ReadOnly Property ImageWidth() As Integer
        Get
            Return picture.Width
        End Get
    End Property

    ReadOnly Property ImageHeight() As Integer
        Get
            Return picture.Height
        End Get
    End Property

    Private _autoSizeImage As Boolean
    Property AutoSizeImage() As Boolean
        Get
            Return _autoSizeImage
        End Get
        Set(ByVal Value As Boolean)
            ' Only assigning True when the value is already True is skipped; every other
            ' assignment stores the value and calls OnResizeImage.
            If Not (Me._autoSizeImage And Value) Then
                Me._autoSizeImage = Value
                Me.OnResizeImage()
            End If
        End Set
    End Property

    Private _maxBorderWidth As Integer
    Property MaxBorderWidth() As Integer
        Get
            Return Me._maxBorderWidth
        End Get
        Set(ByVal Value As Integer)
            Me._maxBorderWidth = Value
        End Set
    End Property

#End Region

#Region "Constructors"

    <System.ComponentModel.Description("something here")> _
    Public Sub New()
        Me.New(Nothing)
    End Sub

    Public Sub New(ByVal image As Image, ByVal imageSize As Size)
        Me.New(image, imageSize, imageSize)
    End Sub

    Public Sub New(ByVal image As Image, ByVal imageSize As Size, ByVal ctlSize As Size)

        picture = New PictureBox()

        'Need to make image thumbnail otherwise opening the film strip becomes slow
        Dim newImage As Bitmap
        ' When either side exceeds 256, both sides are divided by the longer side over 256,
        ' keeping the aspect ratio; for example, 1024x512 gives a ratio of 4 and a 256x128 bitmap.
        If (imageSize.Width > maxSize Or imageSize.Height > maxSize) Then
            Dim ratio As Single
            Dim s As Size
            ratio = CSng(Math.Max(imageSize.Width, imageSize.Height) / maxSize)
            s = New Size( _
                    CInt(CSng(imageSize.Width / ratio)), _
                    CInt(CSng(imageSize.Height / ratio)))
            newImage = New Bitmap(image, s)
        Else
            newImage = New Bitmap(image)
        End If
        ' The caller's image is disposed here, so it must not be Nothing or be used afterwards;
        ' only the new copy is kept.
        image.Dispose()

        Me.Size = ctlSize
        MaxBorderWidth = 8
        Me.Cursor = Cursors.Hand

        ' The picture box gets the unscaled size passed in, so with StretchImage a shrunk
        ' thumbnail is stretched back to fill it.
        ImageSize = imageSize
        picture.SizeMode = PictureBoxSizeMode.StretchImage
        Me.Image = newImage
        picture.Cursor = Cursors.Hand

        Selected = False

        Add()
    End Sub

    Private Sub Add()
        ' Centres the picture box; for example, a 100x100 panel and an 80x60 picture give location
        ' (10, 20).
        picture.Location = New Point( _
                            CInt((Me.Width - ImageWidth) / 2), _
                            CInt((Me.Height - ImageHeight) / 2))

        'Add pictureBox to containing panel
        Me.Controls.Add(picture)
    End Sub

#End Region

#Region "Layout"

    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        Me.OnResizeImage()
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Forwarding through the base handlers lets subscribers to the panel's Click and DoubleClick
    ''' see clicks that land on the picture box.
    ''' </summary>
    Private Sub OnPictureBoxClick(ByVal sender As Object, ByVal e As EventArgs) Handles picture.Click
        MyBase.OnClick(e)
    End Sub

    Private Sub OnPictureBoxDoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles picture.DoubleClick
        MyBase.OnDoubleClick(e)
    End Sub

#End Region

End Class
