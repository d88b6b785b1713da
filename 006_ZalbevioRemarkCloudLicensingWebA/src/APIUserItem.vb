''' <summary>
''' This class defines the UserItem object with the addition of the VersionStampHashString, which allows the WebApi call to confirm that the object is up to date before saving the latest changes.
''' NOTE: In ASP.NET MVC, the reserved word "self" is not supported, so we will not add it to the definition; instead, there are other mechanisms supported in MVC for finding links/hrefs for the object.
''' </summary>
<Newtonsoft.Json.JsonObject(Newtonsoft.Json.MemberSerialization.OptIn)>
Public Class APIUserItem
    Inherits APIUserList

    ''' <summary>
    ''' This field provides the caller with the ability to tell the WebApi what version stamp the object had when retrieved so we can ensure there isn't a newer copy in the system before updating (to prevent clobbering any prior changes).
    ''' </summary>
    <Newtonsoft.Json.JsonProperty("VersionStampHashString", Required:=Newtonsoft.Json.Required.AllowNull)>
    Public Property VersionStampHashString() As String = String.Empty

End Class
