' Draws a combo box whose items are ShComboBoxItem objects, each shown as an icon from a Win32
' image list followed by its text. One image list handle is shared by every instance and must be
' set through hImageList before items are drawn. For each item, OnDrawItem gets a fresh icon from
' GetIcon, draws it at the item's offset, draws the text right after it, and then destroys the
' icon. If drawing fails, the item's ToString or the control's Text is drawn instead.
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

<ToolboxBitmap(GetType(Windows.Forms.ComboBox))> _
Public Class ShComboBox
    Inherits ComboBox

    Declare Function ImageList_GetIcon Lib "comctl32" (ByVal himl As IntPtr, ByVal i As Integer, ByVal flags As Integer) As IntPtr
    Private Declare Auto Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Integer

    Friend Declare Function ImageList_DrawEx Lib "comctl32" (ByVal hIml As IntPtr, _
        ByVal i As Integer, ByVal hdcDst As IntPtr, ByVal x As Integer, ByVal y As Integer, _
        ByVal dx As Integer, ByVal dy As Integer, ByVal rgbBk As Integer, ByVal rgbFg As Integer, _
        ByVal fStyle As Integer) As Integer

    ''' <summary>
    ''' Shared, so every ShComboBox uses the same image list.
    ''' </summary>
    Private Shared _himl As IntPtr

    <System.ComponentModel.Browsable(False), System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shared Property hImageList() As IntPtr
        Get
            Return _himl
        End Get
        Set(ByVal Value As IntPtr)
            _himl = Value
        End Set
    End Property

    Public Sub New()
        ' Owner drawing makes the control call OnDrawItem for every item, all at one fixed height.
        Me.DrawMode = DrawMode.OwnerDrawFixed
    End Sub

    ' Called to display each item, can override either this or drawitem
    Protected Overrides Sub OnDrawItem(ByVal e As System.Windows.Forms.DrawItemEventArgs)
        Dim iconleft As Integer
        Dim itembounds As Rectangle
        Dim g As Graphics
        Dim ico As Icon

        e.DrawBackground()
        e.DrawFocusRectangle()

        Dim item As ShComboBoxItem
        Dim sz As New Size(0, 0)
        Dim textBrush As New SolidBrush(e.ForeColor)
        itembounds = New Rectangle(0, 0, 0, 0)

        Try
            ' When nothing is selected the edit area is drawn with Index -1, so this lookup throws
            ' and the catch draws Text.
            item = DirectCast(Items(e.Index), ShComboBoxItem)
            iconleft = item.Offset
            ico = GetIcon(_himl, item.ImageIndex)
            ' With no icon, the size stays 0 by 0 and adds no width to the text position.
            If ico IsNot Nothing Then sz = ico.Size
            itembounds = e.Bounds
            g = e.Graphics
            If Not item.ImageIndex = -1 Then
                g.DrawIcon(ico, itembounds.Left + iconleft, itembounds.Top)
                ' For example, left 0, a 16-pixel icon and an offset of 2 put the text at x = 18.
                g.DrawString(item.Text, e.Font, textBrush, CSng(itembounds.Left + sz.Width + iconleft), CSng(itembounds.Top))
                ' Icon.FromHandle does not take ownership, so the handle from ImageList_GetIcon
                ' has to be freed here.
                DestroyIcon(ico.Handle)
            Else
                e.Graphics.DrawString(item.Text, e.Font, textBrush, CSng(itembounds.Left + iconleft), CSng(itembounds.Top))
            End If
        Catch ex As Exception
            ' The position uses whatever bounds and offset were set before the failure, which may
            ' still be zero.
            If Not e.Index = -1 Then
                e.Graphics.DrawString(Me.Items(e.Index).ToString, e.Font, textBrush, CSng(itembounds.Left + iconleft), CSng(itembounds.Top))
            Else
                e.Graphics.DrawString(Text, e.Font, textBrush, CSng(itembounds.Left + iconleft), CSng(itembounds.Top))
            End If
        End Try
        textBrush.Dispose()

        ' Lets the base class raise DrawItem, so outside handlers still run.
        MyBase.OnDrawItem(e)
    End Sub

    Private Shared Function GetIcon(ByVal himl As IntPtr, ByVal Index As Integer) As Icon
        Dim ico As Icon = Nothing
        Dim hicon As IntPtr = ImageList_GetIcon(himl, Index, 0)

        ' A zero handle means no icon, so Nothing is returned.
        If hicon <> IntPtr.Zero Then ico = Icon.FromHandle(hicon)

        Return ico
    End Function

End Class
