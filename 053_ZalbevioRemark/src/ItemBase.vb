Imports Open.Disposable

''' <summary>
''' Base of every keyed item of the template model (template, page, field, question, answer): a
''' unique key, by which the owning collection finds the item, and its attributes.
''' </summary>
Public Class ItemBase
    Inherits DisposableBase

    Friend _Attributes As Attributes = Nothing

    ''' <summary>A new item gets a GUID key; collections store the item under it.</summary>
    Public Property Key As String = Guid.NewGuid().ToString()

    Public ReadOnly Property Attributes As Attributes
        Get
            If _Attributes Is Nothing Then _Attributes = New Attributes()
            Return _Attributes
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso _Attributes IsNot Nothing Then
            _Attributes.Dispose()
            _Attributes = Nothing
        End If
    End Sub

End Class
