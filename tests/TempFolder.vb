''' <summary>
''' A new folder for each test, deleted after it.
''' </summary>
Public MustInherit Class TempFolder
    Implements IDisposable

    Protected ReadOnly mDir As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

    Public Sub New()
        IO.Directory.CreateDirectory(mDir)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(mDir, True)
    End Sub

End Class
