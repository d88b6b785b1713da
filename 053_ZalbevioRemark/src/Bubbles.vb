''' <summary>
'''     Представляет коллекцию объектов Bubble
''' </summary>
Public Class Bubbles
    Inherits List(Of Bubble)

#Region "Constructors"

    ''' <summary>
    ''' This adds nothing to List(Of Bubble); bubbles keep insertion order and are reached by
    ''' index.
    ''' </summary>
    Public Sub New()
    End Sub

#End Region
End Class
