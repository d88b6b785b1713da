Imports Zalbevio.Remark
Imports Zalbevio.Remark.Cloud.Licensing.WebAPI
Imports Newtonsoft.Json

''' <summary>
''' Request to locate an IP address. IPAddress must be present and non-null; its format is not
''' checked here.
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIGeoLocationCreate

    ''' <summary> 
    ''' Get/Sets the IP address to locate.
    ''' </summary>
    <JsonProperty(PropertyName:="IPAddress", Required:=Required.Always)>
    Public Property IPAddress As String = Nothing

End Class
