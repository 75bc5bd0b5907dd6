' The tests share the registry, EmulatorManager's shared lists and Windows Forms, so they run one
' at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A fresh folder under the temp path, deleted with everything in it on Dispose.
''' </summary>
Public Class TempFolder
    Implements IDisposable

    Public ReadOnly Path As String = IO.Path.Combine(IO.Path.GetTempPath(), "emtest-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path)
    End Sub

    ''' <summary>
    ''' Writes text to a file below the folder, creating its folders, and returns its full path.
    ''' </summary>
    Public Function Add(ByVal relativePath As String, Optional ByVal text As String = "data") As String
        Dim full As String = IO.Path.Combine(Path, relativePath)
        Directory.CreateDirectory(IO.Path.GetDirectoryName(full))
        File.WriteAllText(full, text)
        Return full
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(Path) Then Directory.Delete(Path, True)
    End Sub
End Class
