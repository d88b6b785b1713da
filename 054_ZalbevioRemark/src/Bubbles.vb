''' <summary>
''' A plain List(Of Bubble) that adds nothing beyond the serializable constructor.
''' </summary>
<Serializable()> _
Public Class Bubbles
    Inherits List(Of Bubble)
    ''' ---------------------------------------------------
    '''  Default Constructor so that object can be serialized
    Sub New()
    End Sub

End Class
