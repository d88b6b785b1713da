''' <summary>
''' One answer choice of a question: the text that is returned when its bubble is read (Value) and
''' its numeric code (Code). The owning Answers collection is found through GetParent.
''' </summary>
Public Class Answer
    Inherits ItemBase

    Friend Event GetParent(ByRef parent As Answers)

    Public Sub New()
    End Sub

    Public Sub New(ByVal value As String, ByVal code As Double)
        Me.Value = value
        Me.Code = code
    End Sub

    Public Property Value As String = String.Empty
    Public Property Code As Double

    Public ReadOnly Property Answers As Answers
        Get
            Dim parent As Answers = Nothing
            RaiseEvent GetParent(parent)
            Return parent
        End Get
    End Property

    Public Shadows Property Key As String
        Get
            Return MyBase.Key
        End Get
        Set(ByVal value As String)
            ' Answers finds its items by key, so the key is frozen once the answer belongs to one.
            If Answers IsNot Nothing Then Throw New InvalidOperationException(My.Resources.ExceptionCannotUpdateKey)
            MyBase.Key = value
        End Set
    End Property

    Public Function Copy(Optional ByVal keepKeys As Boolean = True) As Answer
        Dim result As New Answer(Value, Code)
        result.Key = If(keepKeys, Key, Guid.NewGuid().ToString())
        result.Attributes.AddRange(Attributes)
        Return result
    End Function

End Class
