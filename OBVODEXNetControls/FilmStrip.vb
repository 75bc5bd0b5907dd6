' Shows a horizontal strip of FilmStripImage items inside Panel1, scrolled with TrackBar1 or by
' holding the two scroll buttons. Items are laid out left to right, and the code uses the same
' index for Panel1.Controls and Images. OnAddImage, OnRemoveImage and OnClearImages keep the panel
' layout, the current selection and the trackbar in step, then raise the matching event. No scroll
' offset is stored. Translate moves every child so the trackbar's position lands at the panel
' centre, and CalculateTrackBarValue works out the trackbar value from where the children sit.
' OnLayout resizes the items and the sprocket border when the panel height changes.
Imports System.ComponentModel

<ToolboxBitmap(GetType(FilmStrip), "FilmStrip.ico"), ToolboxItem(True)> _
Public Class FilmStrip

#Region "Properties"

    ''' <summary>
    ''' The parameterless constructor turns automatic image sizing on.
    ''' </summary>
    Public Sub New()
        MyClass.New(True)
    End Sub
    Public Sub New(ByVal autoImageSize As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.Images = New FilmStripImageCollection(Me)

        ' Loads the sprocket bitmap from the manifest resource stored next to the FilmStrip type.
        ' CreateFilmBorder later scales it to the strip height.
        Me.sprocket = New Bitmap(GetType(FilmStrip), "Sprocket1.bmp")
        ' _autoImageSize is the backing field of the AutoImageSize auto-property, since VB names
        ' ignore case.
        Me._autoImageSize = autoImageSize
        Me.ImageSeperation = 10
        Me.SelectedHighlightColor = Color.Blue
        Me.NonselectedHighlightColor = Color.CornflowerBlue

        Me.BackColor = Control.DefaultBackColor
        Me.Panel1.BackColor = Control.DefaultBackColor
    End Sub

    Private _useFilmBorder As Boolean
    ''' <summary>
    ''' Keeps the last value given to ScrollButtonsVisible. The getter returns this field instead of
    ''' reading the buttons.
    ''' </summary>
    Private _scrollButtonsVisible As Boolean

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Images() As FilmStripImageCollection
    ''' <summary>
    ''' When True, each item is scaled to two thirds of the panel height with its aspect ratio kept,
    ''' and the gap comes from GetAutoSeperation instead of ImageSeperation.
    ''' </summary>
    <Description("Determines whether FilmStrip items are automatically sized based on the FilmStrip size."), Browsable(True)> _
    Public Property AutoImageSize() As Boolean
    ''' <summary>
    ''' Used only when AutoImageSize is False. OnAddImage reads it through its backing field
    ''' _imageSeperation.
    ''' </summary>
    <Description("The pixel distance between items in the FilmStrip."), Browsable(True)> _
    Public Property ImageSeperation() As Integer
    <Description("Determines whether the FilmStrip will be displayed with film sprockets as the background." & _
        "FilmStrip items will be automatically sized."), Browsable(True)> _
    Public Property UseFilmBorder() As Boolean
        Get
            Return Me._useFilmBorder
        End Get
        Set(ByVal Value As Boolean)
            ' The setter only acts on a real change. This way the colour saved when the border is
            ' switched on is not replaced by the black that CreateFilmBorder sets.
            If Me._useFilmBorder <> Value Then
                Me._useFilmBorder = Value
                If Value Then
                    oldNonselectedHighlightColor = Me.NonselectedHighlightColor
                    CreateFilmBorder()
                Else
                    Me.StripBackgroundImage = Nothing
                    ' Puts back the non-selected colour that was in use before the film border
                    ' replaced it with black.
                    Me.NonselectedHighlightColor = oldNonselectedHighlightColor
                End If
            End If
        End Set
    End Property
    <Description("The highlight color shown around a FilmStripImage when it is selected."), Browsable(True)> _
    Public Property SelectedHighlightColor() As Color
    <Description("The highlight color shown around a FilmStripImage when it is not selected."), Browsable(True)> _
    Public Property NonselectedHighlightColor() As Color
    <Description("Determines whether the left and right scroll buttons are visible."), Browsable(True)> _
    Public Property ScrollButtonsVisible() As Boolean
        Get
            Return Me._scrollButtonsVisible
        End Get
        Set(ByVal Value As Boolean)
            Me.btnScrollLeft.Visible = Value
            Me.btnScrollRight.Visible = Value
            Me._scrollButtonsVisible = Value
        End Set
    End Property
    <Description("Determines whether the scroll bar is visible."), Browsable(True)> _
    Public Property ScrollBarVisible() As Boolean
        Get
            ' Reads the trackbar directly, so there is no separate field to keep in sync.
            Return Me.TrackBar1.Visible
        End Get
        Set(ByVal Value As Boolean)
            Me.TrackBar1.Visible = Value
        End Set
    End Property
    <Description("Determines the placement of the scroll bar relative to the control.  " & _
        "Not currently used."), Browsable(True)> _
    Public Property ScrollBarAlign() As System.Drawing.ContentAlignment
    <Description("Border style of the image strip portion of this control."), Browsable(True)> _
    Public Property StripBorderStyle() As System.Windows.Forms.BorderStyle
        Get
            Return Panel1.BorderStyle
        End Get
        Set(ByVal Value As BorderStyle)
            Panel1.BorderStyle = Value
        End Set
    End Property
    <Description("Background color of the image strip portion of this control."), Browsable(True)> _
    Public Property StripBackColor() As Color
        Get
            Return Panel1.BackColor
        End Get
        Set(ByVal Value As Color)
            Panel1.BackColor = Value
        End Set
    End Property
    <Description("Background image of the image strip portion of this control.  This is set " & _
    "automatically when UseFilmBorder is TRUE."), Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property StripBackgroundImage() As System.Drawing.Image
        Get
            Return Panel1.BackgroundImage
        End Get
        Set(ByVal Value As System.Drawing.Image)
            Panel1.BackgroundImage = Value
        End Set
    End Property

#End Region

#Region "Events"

    Public Delegate Sub ImageAddedEventHandler(ByVal sender As Object, ByVal e As FilmStripEventArgs)
    Public Event ImageAdded As ImageAddedEventHandler

    Public Delegate Sub ImageDoubleClickedEventHandler(ByVal sender As Object, ByVal e As FilmStripEventArgs)
    Public Event ImageDoubleClicked As ImageDoubleClickedEventHandler

    Public Delegate Sub ImagesClearedEventHandler(ByVal sender As Object, ByVal e As FilmStripEventArgs)
    Public Event ImagesCleared As ImagesClearedEventHandler

    Public Delegate Sub ImageRemovedEventHandler(ByVal sender As Object, ByVal e As FilmStripEventArgs)
    Public Event ImageRemoved As ImageRemovedEventHandler

    Public Delegate Sub ImageClickedEventHandler(ByVal sender As Object, ByVal e As FilmStripEventArgs)
    Public Event ImageClicked As ImageClickedEventHandler

#End Region

#Region " Member variables "
    ''' <summary>
    ''' The item currently painted in SelectedHighlightColor. It is Nothing when the strip is empty,
    ''' and the next added item then becomes selected.
    ''' </summary>
    Private selectedControl As FilmStripImage
    ''' <summary>
    ''' Set by MouseDown and cleared by MouseUp. The scroll loops check these flags on every step.
    ''' </summary>
    Private scrollLeft As Boolean
    Private scrollRight As Boolean
    Private sprocket As Bitmap

    ''' <summary>
    ''' Needed by GetThumbnailImage. Returning False means scaling is never aborted.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Scrolls by moving every child by the same amount, which keeps their spacing. Nothing moves
    ''' when the computed delta is 0.
    ''' </summary>
    Private Sub Translate()
        If Panel1.Controls.Count > 0 Then
            Dim offset As Integer = GetTranslation()
            If offset <> 0 Then
                For Each child As Control In Panel1.Controls
                    child.Location = New Point(child.Location.X + offset, child.Location.Y)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the x shift that brings the point at fraction Value/Maximum of the content range to
    ''' the panel centre. Example: panel width 400 (centre 200), Value 50 of 100, first left 150,
    ''' last right 700. The range is 550 and the point lies 275 in, so delta = 200 - 275 - 150 =
    ''' -225.
    ''' </summary>
    Private Function GetTranslation() As Integer
        Dim centerPoint As Integer = Panel1.ClientRectangle.Width / 2

        Dim offset_scale As Double = TrackBar1.Value / TrackBar1.Maximum

        Dim min_location As Integer
        ' Takes the first child as leftmost and the last as rightmost, which holds because
        ' OnAddImage always appends on the right. Clamping to the centre lets the edge items reach
        ' the middle.
        min_location = Math.Min(Panel1.Controls(0).Left, centerPoint)

        Dim max_location As Integer
        With Panel1.Controls(Panel1.Controls.Count - 1)
            max_location = .Location.X + .Width
        End With
        max_location = Math.Max(max_location, centerPoint)

        Dim total_range As Integer = max_location - min_location

        Dim trackbar_offset As Integer = total_range * offset_scale

        Dim delta As Integer = centerPoint - trackbar_offset - min_location

        Return delta
    End Function

    ''' <summary>
    ''' Does the reverse of GetTranslation: the content point now under the panel centre, as a
    ''' fraction of the range, times Maximum. Example: min 150, max 700, centre 200 gives 50 / 550 *
    ''' 100, about 9.
    ''' </summary>
    Private Sub CalculateTrackBarValue()
        If Panel1.Controls.Count > 0 Then
            Dim centerPoint As Integer = Panel1.ClientRectangle.Width / 2

            ' the leftmost
            Dim min_location As Integer
            min_location = Math.Min(Panel1.Controls(0).Left, centerPoint)

            ' the rightmost
            Dim max_location As Integer
            With Panel1.Controls(Panel1.Controls.Count - 1)
                max_location = .Location.X + .Width
            End With
            max_location = Math.Max(max_location, centerPoint)

            Dim total_range As Integer
            total_range = max_location - min_location

            Dim center_offset As Integer
            center_offset = CDbl(centerPoint - min_location) / CDbl(total_range) * TrackBar1.Maximum

            TrackBar1.Value = center_offset
        Else
            ' With nothing to show, the trackbar rests at its midpoint. OnClearImages does the
            ' same.
            TrackBar1.Value = TrackBar1.Maximum / 2

        End If
    End Sub

#Region "Methods & Event handlers"

    ' calls the Translate() method to actually scroll
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        Translate()
    End Sub

    ''' <summary>
    ''' Items and the border are only resized when base layout actually changed the panel height.
    ''' The trackbar is recalculated after every layout.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal levent As System.Windows.Forms.LayoutEventArgs)

        Dim oldHeight As Integer = Panel1.Height
        MyBase.OnLayout(levent)
        ' AutoImageSize is used to shrink and stretch the images to fit
        ' the control. The only change really required here is to change
        ' the Impage width/height ratio
        If Panel1.Height <> oldHeight Then
            If UseFilmBorder Then CreateFilmBorder()
            Dim firstSeperation As Boolean = True
            ' Static keeps its value between calls. When auto-sizing, it is always overwritten by
            ' the first item before any later item reads it.
            Static last_placement As Integer
            Dim imageHeight As Single = Panel1.Height * 2 / 3
            For Each image As FilmStripImage In Images
                If AutoImageSize Then
                    image.AutoSizeImage = True
                    ' Uses the item's current aspect ratio. Example: a 80x40 item in a 90-pixel
                    ' panel (target height 60) becomes 120x60.
                    Dim ratio As Single = image.Width / image.Height

                    image.Size = New Size(Math.Ceiling(imageHeight * ratio), Math.Ceiling(imageHeight))
                    Dim sep As Integer = GetAutoSeperation()
                    If Not firstSeperation Then
                        image.Left = last_placement + sep
                    End If
                    firstSeperation = False
                End If
                last_placement = image.Left + image.Width
                ' Centres the item vertically. The BorderStyle enum value (None 0, FixedSingle 1,
                ' Fixed3D 2) is used as a per-side border width in pixels. Example: (90 - 2 - 60)
                ' / 2 = 14.
                image.Top = (Panel1.Height - 2 * StripBorderStyle - image.Height) / 2
            Next
        End If
        CalculateTrackBarValue()
    End Sub

    ''' <summary>
    ''' Places the item already stored at index in Images, adds it to Panel1, updates the trackbar
    ''' and selection, and wires up its click handlers.
    ''' </summary>
    Friend Sub OnAddImage(ByVal index As Integer)
        Dim fsi As FilmStripImage = CType(Images.Item(index), FilmStripImage)
        Dim seperation As Integer

        ' If autosizing, resize the new control to match current images
        If AutoImageSize Then
            fsi.AutoSizeImage = True
            Dim ratio As Single = fsi.Width / fsi.Height
            fsi.Size = New Size(Panel1.Height * 2 / 3 * ratio, Panel1.Height * 2 / 3)
            seperation = GetAutoSeperation()
        Else
            seperation = _imageSeperation
        End If

        ' Add the new item to the film strip
        If Me.Panel1.Controls.Count > 0 Then
            ' Appends to the right of the current last child, so panel order stays left-to-right
            ' order.
            fsi.Left = Me.Panel1.Controls(Me.Panel1.Controls.Count - 1).Left + Me.Panel1.Controls(Me.Panel1.Controls.Count - 1).Width + seperation
        Else
            ' The first item is centred, which matches a midpoint trackbar.
            fsi.Left = Panel1.ClientRectangle.Width / 2 - fsi.Width / 2
        End If
        fsi.Top = (Panel1.Height - 2 * StripBorderStyle - fsi.Height) / 2
        Panel1.Controls.Add(fsi)

        ' Adjust scroll bar
        CalculateTrackBarValue()

        ' Only the first item added to an empty or deselected strip becomes selected.
        If selectedControl Is Nothing Then
            selectedControl = fsi
            fsi.BackColor = Me.SelectedHighlightColor
        Else
            fsi.BackColor = Me.NonselectedHighlightColor
        End If

        ' Add events for image
        AddHandler fsi.Click, New EventHandler(AddressOf OnImageClicked)
        AddHandler fsi.DoubleClick, New EventHandler(AddressOf OnImageDoubleClicked)

        ' Throw event
        Dim evnt As New FilmStripEventArgs(index)
        RaiseEvent ImageAdded(Me, evnt)
    End Sub

    ''' <summary>
    ''' Removes the panel child at index and closes the gap by shifting each later child left by the
    ''' removed item's width plus the gap.
    ''' </summary>
    Friend Sub OnRemoveImage(ByVal index As Integer)
        Dim isLastImage As Boolean = False
        ' Decided before the removal, because removing changes Controls.Count.
        If index = Panel1.Controls.Count - 1 Then
            isLastImage = True
        End If

        ' Determine the distance to move the other images
        Dim shift As Integer
        If AutoImageSize Then
            shift = GetAutoSeperation()
        Else
            shift = ImageSeperation
        End If
        ' Example: removing a 120-wide item with a gap of 30 moves each later item 150 pixels
        ' left.
        shift = Panel1.Controls(index).Width + shift
        ' A removed selection is cleared, so that the next added image becomes selected.
        If Panel1.Controls(index) Is selectedControl Then selectedControl = Nothing

        ' Remove the image
        Panel1.Controls.RemoveAt(index)

        ' Move other images
        If Not isLastImage Then
            Dim fsi As FilmStripImage
            Dim i As Integer
            ' Uses the same index into Images as into Panel1.Controls, relying on both lists
            ' staying in the same order.
            For i = index To Panel1.Controls.Count - 1
                fsi = CType(Images.Item(i), FilmStripImage)
                fsi.Location = New Point(fsi.Location.X - shift, fsi.Location.Y)
            Next
        End If

        ' A non-empty strip is re-centred from the current trackbar value. An empty one resets the
        ' trackbar to its midpoint.
        If Images.Count <> 0 Then
            Translate()
        Else
            CalculateTrackBarValue()
        End If

        Dim evnt As New FilmStripEventArgs(index)
        RaiseEvent ImageRemoved(Me, evnt)
    End Sub

    ''' <summary>
    ''' Raises ImagesCleared with an argument built without an index, unlike the per-item events.
    ''' </summary>
    Friend Sub OnClearImages()
        Panel1.Controls.Clear()
        selectedControl = Nothing
        TrackBar1.Value = TrackBar1.Maximum / 2
        Dim evnt As New FilmStripEventArgs
        RaiseEvent ImagesCleared(Me, evnt)
    End Sub

    ''' <summary>
    ''' Runs on the UI thread until the button is released or the minimum is reached. Each step
    ''' moves the trackbar, redraws through Translate, and sleeps 40 ms.
    ''' </summary>
    Private Sub btnScrollLeft_OnMouseDown()
        Dim speed As Integer
        While scrollLeft And (TrackBar1.Value > TrackBar1.Minimum)
            ' Each step is 1 percent of Maximum, recomputed every pass. A Maximum of 100 moves 1
            ' per step, about 25 steps a second.
            speed = 0.01 * TrackBar1.Maximum
            TrackBar1.Value = Math.Max(0, TrackBar1.Value - speed)
            Translate()
            System.Threading.Thread.Sleep(40)
            ' Lets the MouseUp handler run so it can clear scrollLeft and end the loop.
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Mirrors the left loop, going up toward Maximum.
    ''' </summary>
    Private Sub btnScrollRight_OnMouseDown()
        Dim speed As Integer
        While scrollRight And (TrackBar1.Value < TrackBar1.Maximum)
            speed = 0.01 * TrackBar1.Maximum
            TrackBar1.Value = Math.Min(TrackBar1.Maximum, TrackBar1.Value + speed)
            Translate()
            System.Threading.Thread.Sleep(40)
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Holds the non-selected colour saved when the film border is switched on, so switching it off
    ''' can restore it.
    ''' </summary>
    Private oldNonselectedHighlightColor As System.Drawing.Color

    ''' <summary>
    ''' Scales the sprocket to the strip's inner height with its aspect ratio kept, and sets it as
    ''' Panel1's background. Example: a 20x40 sprocket in an inner height of 80 gives ratio 2 and a
    ''' 40x80 tile.
    ''' </summary>
    Private Sub CreateFilmBorder()
        Dim thumbnailHeight As Integer = Panel1.Height - 2 * Panel1.BorderStyle
        ' A panel too small to fit inside its border leaves the background and colours unchanged.
        If thumbnailHeight > 0 Then
            'deal with aliasing...
            Dim thumb As Bitmap
            Dim myCallback As New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback)
            Dim ratio As Single = thumbnailHeight / sprocket.Height
            thumb = Me.sprocket.GetThumbnailImage(Math.Ceiling(Me.sprocket.Width * ratio), thumbnailHeight, myCallback, IntPtr.Zero)

            ' Non-selected items get black surrounds to match the film look.
            Me.NonselectedHighlightColor = Color.Black

            ' The border made for the previous size is released once the new one is shown.
            Dim oldBorder As Image = Me.StripBackgroundImage
            ' The new image is assigned before the old one is disposed, so the panel never holds a
            ' disposed background.
            Me.StripBackgroundImage = thumb
            If oldBorder IsNot Nothing Then oldBorder.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Uses a third of the whole control's height, not the panel's. Example: a height of 90 gives a
    ''' gap of 30.
    ''' </summary>
    Private Function GetAutoSeperation() As Integer
        Return Me.Height / 3
    End Function

    ''' <summary>
    ''' Moves the highlight from the previous selection to the clicked item, then reports the item's
    ''' index in Images.
    ''' </summary>
    Private Sub OnImageClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fsi As FilmStripImage = CType(sender, FilmStripImage)

        If (Me.selectedControl IsNot Nothing) Then selectedControl.BackColor = NonselectedHighlightColor
        fsi.BackColor = SelectedHighlightColor
        selectedControl = fsi

        Dim evnt As New FilmStripEventArgs(Images.IndexOf(fsi))
        ' The clicked item is passed as the sender, not the FilmStrip.
        RaiseEvent ImageClicked(sender, evnt)
    End Sub

    ''' <summary>
    ''' Selects the item just like a single click, then raises ImageDoubleClicked with that item as
    ''' the sender.
    ''' </summary>
    Private Sub OnImageDoubleClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fsi As FilmStripImage = CType(sender, FilmStripImage)

        If (Me.selectedControl IsNot Nothing) Then selectedControl.BackColor = NonselectedHighlightColor
        fsi.BackColor = SelectedHighlightColor
        selectedControl = fsi

        Dim evnt As New FilmStripEventArgs(Images.IndexOf(fsi))
        RaiseEvent ImageDoubleClicked(sender, evnt)
    End Sub

#Region "Button EventHandlers"

    ''' <summary>
    ''' The flag must be set before entering the loop, because the loop checks it on its first pass.
    ''' </summary>
    Private Sub btnScrollLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollLeft.MouseDown
        scrollLeft = True
        btnScrollLeft_OnMouseDown()
    End Sub

    Private Sub btnScrollLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollLeft.MouseUp
        scrollLeft = False
    End Sub

    Private Sub btnScrollRight_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollRight.MouseDown
        scrollRight = True
        btnScrollRight_OnMouseDown()
    End Sub

    Private Sub btnScrollRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnScrollRight.MouseUp
        scrollRight = False
    End Sub

#End Region

#End Region

End Class
