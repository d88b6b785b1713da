' Stand-in for the Open.Disposable library's DisposableBase, which is not in the repository.
' Only what the parts call: a public Dispose that runs the overridable Dispose(disposing) once.
Namespace Open.Disposable

    Public MustInherit Class DisposableBase
        Implements IDisposable

        Private _Disposed As Boolean

        Public Sub Dispose() Implements IDisposable.Dispose
            If _Disposed Then Return
            _Disposed = True
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ' Derived classes release what they hold here.
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        End Sub

    End Class

End Namespace
