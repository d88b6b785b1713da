''' <summary>A test class with a temporary folder of its own, made before each test and removed after it.</summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly _Folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())

    Protected Sub New()
        Directory.CreateDirectory(_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(_Folder, True)
        Catch
        End Try
    End Sub

End Class
