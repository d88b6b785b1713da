Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Body for creating a query. Columns is optional and starts empty; no ID or version stamp is
''' sent.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
<DataContract>
Public Class APIQueryCreate : Inherits APIQuery

    ''' <summary> 
    ''' Get/Sets the columns returned by this query.
    ''' </summary>
    <JsonProperty(PropertyName:="Columns")>
    Public Property Columns As New List(Of String)

End Class
