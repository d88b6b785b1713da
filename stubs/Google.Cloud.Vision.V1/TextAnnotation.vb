' Stands in for the result messages of Google.Cloud.Vision.V1 (Google Cloud Vision, not served):
' TextAnnotation > Page > Block > Paragraph > Word > Symbol, with their bounding polygons, read
' from the images:annotate answer's fullTextAnnotation.
Imports Google.Protobuf.Collections

Public Class TextAnnotation
    Public ReadOnly Property Pages As New RepeatedField(Of Page)
    Public Property Text As String

    Public Overrides Function ToString() As String
        Return Newtonsoft.Json.JsonConvert.SerializeObject(Me)
    End Function
End Class

Public Class Page
    Public ReadOnly Property Blocks As New RepeatedField(Of Block)
End Class

Public Class Block
    Public ReadOnly Property Paragraphs As New RepeatedField(Of Paragraph)
End Class

Public Class Paragraph
    Public ReadOnly Property Words As New RepeatedField(Of Word)
End Class

Public Class Word
    Public Property BoundingBox As BoundingPoly
    Public ReadOnly Property Symbols As New RepeatedField(Of Symbol)
    Public Property Confidence As Single
End Class

Public Class Symbol
    Public Property BoundingBox As BoundingPoly
    Public Property Confidence As Single
    Public Property Text As String
End Class

Public Class BoundingPoly
    Public ReadOnly Property Vertices As New RepeatedField(Of Vertex)
End Class

Public Class Vertex
    Public Property X As Integer
    Public Property Y As Integer

    Public Sub New()
    End Sub

    Public Sub New(other As Vertex)
        X = other.X
        Y = other.Y
    End Sub
End Class
