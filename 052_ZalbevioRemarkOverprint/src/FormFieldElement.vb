Imports System.ComponentModel
Imports Zalbevio.Remark.DeepCloning

''' <summary>
''' A form field of a fillable element. It holds no settings of its own yet, so its clone is a new field.
''' </summary>
<Serializable>
<EditorBrowsable(EditorBrowsableState.Never)>
Public Class FormFieldElement
    Implements IDeepCloneable(Of FormFieldElement)

    Public Function DeepClone() As FormFieldElement Implements IDeepCloneable(Of FormFieldElement).DeepClone
        Return New FormFieldElement()
    End Function

End Class
