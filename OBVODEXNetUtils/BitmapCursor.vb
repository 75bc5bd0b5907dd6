' Builds a Windows Forms cursor from a copy of a given bitmap, with an existing cursor drawn over
' its top-left corner. The constructor paints onto a clone and turns the clone into two GDI bitmap
' handles. It passes them through the ICONINFO field to CreateIconIndirect in Create, then deletes
' the handles. The resulting cursor handle is kept so that Dispose can destroy it.
Imports System.Drawing
Imports System.Runtime.InteropServices

Public Class BitmapCursor
    Implements IDisposable

    ''' <summary>
    ''' Sequential layout matches the Win32 ICONINFO record that CreateIconIndirect reads, and fIcon
    ''' set to False asks for a cursor rather than an icon.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure ICONINFO
        Public fIcon As Boolean
        Public xHotspot As Integer
        Public yHotspot As Integer
        Public hbmMask As IntPtr
        Public hbmColor As IntPtr
    End Structure

    <DllImport("USER32.DLL")> _
    Public Shared Function CreateIconIndirect(ByRef iconinfo As ICONINFO) As IntPtr
    End Function
    <DllImport("USER32.DLL")> _
    Public Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function
    <DllImport("GDI32.DLL")> _
    Public Shared Function DeleteObject(ByVal hObject As IntPtr) As Boolean
    End Function

    Private info As ICONINFO
    Private _cursor As Windows.Forms.Cursor = Nothing
    Private hCursor As IntPtr = IntPtr.Zero
    Private disposed As Boolean = False

    Public Sub New(ByVal bmp As Bitmap, ByVal csr As Windows.Forms.Cursor)
        info = New ICONINFO
        info.fIcon = False
        ' The hotspot is the top-left pixel, which is also where the drawn cursor's image starts.
        info.xHotspot = 0
        info.yHotspot = 0
        ' Drawing goes onto a clone so the caller's bitmap is left unchanged.
        Dim bmpClone As Bitmap = CType(bmp.Clone, Bitmap)
        Dim gr As Graphics = Graphics.FromImage(bmpClone)
        csr.Draw(gr, New Rectangle(New Point(0, 0), csr.Size))
        info.hbmMask = bmpClone.GetHbitmap
        info.hbmColor = bmpClone.GetHbitmap
        gr.Dispose()
        bmpClone.Dispose()
        Create()
        ' CreateIconIndirect copies both bitmaps into the cursor, so they are deleted here.
        BitmapCursor.DeleteObject(info.hbmMask)
        BitmapCursor.DeleteObject(info.hbmColor)
    End Sub
    Private Sub Create()
        hCursor = BitmapCursor.CreateIconIndirect(info)
        _cursor = New Windows.Forms.Cursor(hCursor)
    End Sub

    Public ReadOnly Property Cursor() As Windows.Forms.Cursor
        Get
            Return _cursor
        End Get
    End Property

    'Implement interface...
    Public Sub Dispose() Implements IDisposable.Dispose
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
            End If
            'now release unmanaged resource
            If Not hCursor.Equals(IntPtr.Zero) Then
                BitmapCursor.DestroyIcon(hCursor)
            End If
        End If
        Me.disposed = True
    End Sub
End Class
