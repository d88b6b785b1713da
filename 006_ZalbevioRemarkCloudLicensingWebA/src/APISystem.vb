' Describes one activated system by its activation ID, fingerprint, name, domain and operating
' system, as exchanged in JSON.
Imports System
Imports Newtonsoft.Json

Public Class APISystem

    Public Sub New()
        Me.ActivationID = String.Empty
        Me.Fingerprint = String.Empty
        Me.Name = String.Empty
        Me.Domain = String.Empty
        Me.OperatingSystem = String.Empty
    End Sub

    ''' <summary>
    ''' ActivationID must appear in the JSON and must not be null; the other properties must appear
    ''' but may be null.
    ''' </summary>
    <JsonProperty(PropertyName:="ActivationID", Required:=Required.Always)>
    Public Property ActivationID As String

    <JsonProperty(PropertyName:="Fingerprint", Required:=Required.AllowNull)>
    Public Property Fingerprint As String

    <JsonProperty("Name", Required:=Required.AllowNull)>
    Public Property Name As String

    <JsonProperty("Domain", Required:=Required.AllowNull)>
    Public Property Domain As String

    <JsonProperty("OperatingSystem", Required:=Required.AllowNull)>
    Public Property OperatingSystem As String

End Class
