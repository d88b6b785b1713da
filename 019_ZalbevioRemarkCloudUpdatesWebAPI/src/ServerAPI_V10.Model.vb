' Data models exchanged as JSON through Newtonsoft.Json for update checks and user records; opt-in
' serialization means only members carrying JsonProperty are read or written, and each is marked
' Required.Always, so deserialization throws when one is absent or null. APIUpdateItem exposes its
' version as a Version object while storing it as text in a private serialized field that both
' paths read and write. APIUserList and APIUserItem carry the same user fields, and APIUserItem
' adds a hash string and a lookup that picks a usable email address from its own fields.
Imports System.ComponentModel.DataAnnotations
Imports Newtonsoft.Json

<JsonObject(MemberSerialization.OptIn)>
Public Class APIUpdateItem
    <JsonProperty(PropertyName:="ProductID", Required:=Required.Always)>
    Public Property ProductID As String = String.Empty
    <JsonProperty(PropertyName:="IsUpdateAvailable", Required:=Required.Always)>
    Public Property IsUpdateAvailable As Boolean
    <JsonProperty(PropertyName:="IsDownloadEnabled", Required:=Required.Always)>
    Public Property IsDownloadEnabled As Boolean
    <JsonProperty(PropertyName:="ExpirationDate", Required:=Required.Always)>
    Public Property ExpirationDate As Nullable(Of DateTime)
    <JsonProperty(PropertyName:="LatestVersion", Required:=Required.Always)>
    Public Property LatestVersion As Version
        Get
            Dim vRV As Version = Nothing
            Return IIf(Version.TryParse(sLatestVersion, vRV), vRV, New Version("1.0.0.0"))
        End Get
        Set(value As Version)
            ' Stores only the text form, so Version("2.3") round-trips as "2.3" rather than a
            ' four-part string; assigning Nothing raises a NullReferenceException.
            sLatestVersion = value.ToString
        End Set
    End Property
    <JsonProperty(PropertyName:="sLatestVersion", Required:=Required.Always)>
    Dim sLatestVersion As String = "1.0.0.0" ' Keep this version in sync!
    <JsonProperty(PropertyName:="ReleaseDate", Required:=Required.Always)>
    Public Property ReleaseDate As Nullable(Of DateTime)
    <JsonProperty(PropertyName:="ReleaseNotes", Required:=Required.Always)>
    Public Property ReleaseNotes As String
    <JsonProperty(PropertyName:="Banners", Required:=Required.Always)>
    Public Property Banners As List(Of APIBannerItem) = New List(Of APIBannerItem)
End Class

''' <summary>
''' Basic User Item used by the ClientForm to validate an end user
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIUserList
    ''' <summary>
    ''' Holds the same fields as APIUserItem apart from VersionStampHashString and the email lookup,
    ''' with IsAdmin listed before IsApproved.
    ''' </summary>
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID As String
    <JsonProperty(PropertyName:="UserName", Required:=Required.Always)>
    Public Property UserName As String = String.Empty
    <JsonProperty(PropertyName:="Salutation", Required:=Required.Always)>
    Public Property Salutation As String = String.Empty
    <JsonProperty(PropertyName:="FirstName", Required:=Required.Always)>
    Public Property FirstName As String = String.Empty
    <JsonProperty(PropertyName:="MiddleName", Required:=Required.Always)>
    Public Property MiddleName As String = String.Empty
    <JsonProperty(PropertyName:="LastName", Required:=Required.Always)>
    Public Property LastName As String = String.Empty
    <JsonProperty(PropertyName:="OrganizationName", Required:=Required.Always)>
    Public Property OrganizationName As String = String.Empty
    <JsonProperty(PropertyName:="AlternateEmail", Required:=Required.Always)>
    Public Property AlternateEmail As String = String.Empty
    <JsonProperty(PropertyName:="TimeZoneID", Required:=Required.Always)>
    Public Property TimeZoneID As String = String.Empty
    <JsonProperty(PropertyName:="UTCOffset", Required:=Required.Always)>
    Public Property UTCOffset As String = String.Empty
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    Public Property DateCreated As DateTime
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    Public Property LastUpdatedDate As DateTime
    <JsonProperty(PropertyName:="IsActive", Required:=Required.Always)>
    Public Property IsActive As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="IsAdmin", Required:=Required.Always)>
    Public Property IsAdmin As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="IsApproved", Required:=Required.Always)>
    Public Property IsApproved As Nullable(Of Boolean) = Nothing
End Class

''' <summary>
''' Basic User Item used by the ClientForm to validate an end user
''' </summary>
<JsonObject(MemberSerialization.OptIn)>
Public Class APIUserItem
    <JsonProperty(PropertyName:="ID", Required:=Required.Always)>
    Public Property ID As String
    <JsonProperty(PropertyName:="UserName", Required:=Required.Always)>
    Public Property UserName As String = String.Empty
    <JsonProperty(PropertyName:="Salutation", Required:=Required.Always)>
    Public Property Salutation As String = String.Empty
    <JsonProperty(PropertyName:="FirstName", Required:=Required.Always)>
    Public Property FirstName As String = String.Empty
    <JsonProperty(PropertyName:="MiddleName", Required:=Required.Always)>
    Public Property MiddleName As String = String.Empty
    <JsonProperty(PropertyName:="LastName", Required:=Required.Always)>
    Public Property LastName As String = String.Empty
    <JsonProperty(PropertyName:="OrganizationName", Required:=Required.Always)>
    Public Property OrganizationName As String = String.Empty
    <JsonProperty(PropertyName:="AlternateEmail", Required:=Required.Always)>
    Public Property AlternateEmail As String = String.Empty
    <JsonProperty(PropertyName:="TimeZoneID", Required:=Required.Always)>
    Public Property TimeZoneID As String = String.Empty
    <JsonProperty(PropertyName:="UTCOffset", Required:=Required.Always)>
    Public Property UTCOffset As String = String.Empty
    <JsonProperty(PropertyName:="DateCreated", Required:=Required.Always)>
    Public Property DateCreated As DateTime
    <JsonProperty(PropertyName:="LastUpdatedDate", Required:=Required.Always)>
    Public Property LastUpdatedDate As DateTime
    <JsonProperty(PropertyName:="IsActive", Required:=Required.Always)>
    Public Property IsActive As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="IsApproved", Required:=Required.Always)>
    Public Property IsApproved As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="IsAdmin", Required:=Required.Always)>
    Public Property IsAdmin As Nullable(Of Boolean) = Nothing
    <JsonProperty(PropertyName:="VersionStampHashString", Required:=Required.Always)>
    Public Property VersionStampHashString As String = String.Empty
    ''' <summary>
    ''' Tries UserName first and falls back to AlternateEmail, reading the auto-property backing
    ''' fields directly; if UserName holds a plain login name and AlternateEmail a valid address,
    ''' the alternate is returned, and if neither passes, an empty string is returned rather than
    ''' Nothing.
    ''' </summary>
    Public Function GetPreferredEmailAddress() As String
        'Check our user name field first
        If IsEmailAddressValid(_UserName) Then Return _UserName
        'If we fall through, check our alternate email
        If IsEmailAddressValid(_AlternateEmail) Then Return _AlternateEmail
        'We didn't find anything, return empty string
        Return String.Empty
    End Function
    ''' <summary>
    ''' Applies two checks in turn, and an address counts as valid only if both pass.
    ''' </summary>
    Private Function IsEmailAddressValid(sEmailAddress As String) As Boolean
        ' Stays False when the input is null, empty or whitespace, so those inputs return False
        ' without being parsed.
        Dim bRV As Boolean
        Try
            If Not String.IsNullOrWhiteSpace(sEmailAddress) Then

                ' The MailAddress constructor throws on a malformed address, which sends control
                ' to the Catch and returns False before the regex runs.
                Dim m = New System.Net.Mail.MailAddress(sEmailAddress)
                ' Accepts a quoted local part or an unquoted one that starts and ends with a
                ' letter or digit and has no doubled dots, then a domain written either as a
                ' bracketed four-part number or as dotted labels ending in a two-to-six-letter
                ' suffix.
                bRV = Text.RegularExpressions.Regex.IsMatch(sEmailAddress, "^(?("")(""[^""]+?""@)|(([0-9a-zA-Z]((\.(?!\.))|[-!#\$%&'\*\+/=\?\^`\{\}\|~\w])*)(?<=[0-9a-zA-Z])@))(?(\[)(\[(\d{1,3}\.){3}\d{1,3}\])|(([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,6}))$")
            End If
            Return bRV
        Catch ex As Exception
            ' Any exception from parsing or matching is treated as an invalid address instead of
            ' reaching the caller.
            Return False
        End Try
    End Function
End Class
