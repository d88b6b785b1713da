' Defines a Query entity and its QueryParameter children, which carry name, value, type and
' display order. Each parameter points back to its Query by QueryID and by reference. The
' reference is excluded from JSON, so serializing a Query with its parameters does not loop from
' child back to parent.
Imports Newtonsoft.Json

<Serializable>
Public Class QueryParameter
    Inherits RemarkEntityBase

    Public Sub New()
        Query = Nothing
        Name = Nothing
        Value = Nothing
        Type = Nothing
    End Sub

    Public Overridable Property QueryID As Guid

    <JsonIgnore>
    Public Overridable Property Query As Query

    Public Overridable Property Name As String

    Public Overridable Property Value As String

    Public Overridable Property Type As String

    Public Overridable Property DisplayOrder As Integer

End Class

<Serializable>
Public Class Query
    Inherits RemarkEntityBase

    Public Sub New()
        Query = Nothing
        Definition = Nothing
        Name = Nothing
        Type = Nothing
        Category = Nothing
        Description = Nothing
        Columns = Nothing
        ' Parameters starts as an empty list rather than Nothing, so callers can add to it without
        ' a null check.
        Parameters = New List(Of QueryParameter)
    End Sub

    Public Overridable Property Query As String

    Public Overridable Property Definition As String

    Public Overridable Property Name As String

    Public Overridable Property Type As String

    Public Overridable Property Category As String

    Public Overridable Property Description As String

    Public Overridable Property Columns As String

    Public Overridable Property IsStatic As Boolean

    Public Overridable Property Parameters As IList(Of QueryParameter)

End Class
