''' <summary>
''' Base class for an RQS object.
''' </summary>
Public MustInherit Class ItemBase
  Implements IDisposable

  ''' <summary>
  ''' Base for items that carry a lazily created Properties set. Derived types add their own fields
  ''' and copying.
  ''' </summary>
  Protected Sub New()
    _Properties = Nothing
  End Sub

  ''' <summary>
  ''' Gets the properties for the item.
  ''' </summary>
  Public ReadOnly Property Properties As Properties
    Get
      If _Properties Is Nothing Then _Properties = New Properties
      Return _Properties
    End Get
  End Property

  ''' <summary>
  ''' Declared Friend so code in this assembly can test for Nothing without triggering the lazy
  ''' creation in Properties.
  ''' </summary>
  Friend _Properties As Properties

#Region "IDisposable Support"
  Private disposedValue As Boolean ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then

        ' Only the Properties set is disposed, and only if it was created. Reading Properties
        ' after Dispose creates a new one.
        If _Properties IsNot Nothing Then
          _Properties.Dispose()
          _Properties = Nothing
        End If

      End If
    End If
    Me.disposedValue = True
  End Sub


  ''' <summary>
  ''' This code added by Visual Basic to correctly implement the disposable pattern.
  ''' </summary>
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region

End Class
