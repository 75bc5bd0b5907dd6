''' <summary>
''' Closes each modal dialog, such as a message box, that opens on this thread while it lives, as a
''' user who dismisses it does, and counts them.
''' </summary>
Public Class DialogCloser
    Implements IDisposable

    Public Closed As Integer
    Private WithEvents timer As New Timer With {.Interval = 100, .Enabled = True}

    ''' <summary>
    ''' Handles first what windows of earlier tests left queued on this thread: under Mono, some of
    ''' it ends the next modal loop at once.
    ''' </summary>
    Public Sub New()
        Application.DoEvents()
    End Sub

    Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToArray()
            dialog.Close()
            Closed += 1
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub
End Class
