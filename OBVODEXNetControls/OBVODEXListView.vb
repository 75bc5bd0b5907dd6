''' <summary>
''' A ListView that has extended characteristics.
''' </summary>
<ToolboxBitmap(GetType(ListView))> _
Public Class OBVODEXListView
    Inherits ListView

#Region " Declarations "

    'declare the events that can be raised by this control.
    Public Event ColumnsRepainted(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Win32 window message identifiers compared against Message.Msg; WndProc acts only on
    ''' WM_PAINT.
    ''' </summary>
    Private Const WM_HSCROLL As Integer = &H114
    Private Const WM_VSCROLL As Integer = &H115
    Private Const WM_MOUSEWHEEL As Integer = &H20A
    Private Const WM_COMMAND As Integer = &H111
    Private Const WM_USER As Integer = &H400
    Private Const WM_PAINT As Integer = &HF

    Private Const SBS_HORZ As Integer = &H0
    Private Const SBS_VERT As Integer = &H1

    ''' <summary>
    ''' Scroll request codes come in pairs with equal values because the same code means up or left,
    ''' or down or right, depending on which scroll bar sent it.
    ''' </summary>
    Private Const SB_LINEUP As Integer = &H0
    Private Const SB_LINELEFT As Integer = &H0
    Private Const SB_LINEDOWN As Integer = &H1
    Private Const SB_LINERIGHT As Integer = &H1
    Private Const SB_PAGEUP As Integer = &H2
    Private Const SB_PAGELEFT As Integer = &H2
    Private Const SB_PAGEDOWN As Integer = &H3
    Private Const SB_PAGERIGHT As Integer = &H3
    Private Const SB_THUMBPOSITION As Integer = &H4
    Private Const SB_THUMBTRACK As Integer = &H5
    Private Const SB_TOP As Integer = &H6
    Private Const SB_LEFT As Integer = &H6
    Private Const SB_BOTTOM As Integer = &H7
    Private Const SB_RIGHT As Integer = &H7
    Private Const SB_ENDSCROLL As Integer = &H8

#End Region

    ''' <summary>
    ''' Backing field for AlignRightColumn; it starts False, matching the DefaultValue attribute, so
    ''' the designer writes it out only when it is changed.
    ''' </summary>
    Private _alignRightColumn As Boolean


#Region " Properties "

    <System.ComponentModel.DefaultValue(False), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Indicates whether the control will auto-align the right most column with the right edge of the control.")> _
    Public Property AlignRightColumn() As Boolean
        Get
            Return _alignRightColumn
        End Get
        Set(ByVal Value As Boolean)
            _alignRightColumn = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each paint message in Details view resizes the last column when asked and notifies
    ''' subscribers, and the message is then always passed to the base ListView so normal drawing
    ''' still happens.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case WM_PAINT
                ' The column count check keeps the index Count - 1 from becoming -1 when there are
                ' no columns.
                If Me.View = View.Details And Me.Columns.Count > 0 Then
                    If _alignRightColumn = True Then
                        ' A width of -2 makes the last column fill the remaining client width, so
                        ' with 3 columns Columns(2) stretches to the right edge.
                        Me.Columns(Me.Columns.Count - 1).Width = -2
                    End If
                    'raise the event so the user can do code on that.
                    RaiseEvent ColumnsRepainted(Me, New EventArgs)
                End If
        End Select
        MyBase.WndProc(m)
    End Sub

End Class
