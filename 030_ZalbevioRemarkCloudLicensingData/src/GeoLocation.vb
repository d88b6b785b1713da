' Stores an IP address with its coordinates and place names as text, and judges whether the
' location is usable.
Option Strict On
Option Explicit On

<Serializable()>
Public Class GeoLocation
    Inherits RemarkEntityBase

    Public Sub New()
        IPAddress = Nothing
        Longitude = Nothing
        Latitude = Nothing
        Country = Nothing
        Region = Nothing
        City = Nothing
    End Sub
    Public Overridable Property IPAddress As String
    Public Overridable Property Longitude As String
    Public Overridable Property Latitude As String
    Public Overridable Property Country As String
    Public Overridable Property Region As String
    Public Overridable Property City As String

    Public Function IsValid() As Boolean
        ' Both coordinates must be non-blank and parse through Val to nonzero, so "0" or "abc"
        ' fails; the record must also have been updated within the last 365 days.
        Return (Not String.IsNullOrWhiteSpace(Longitude) AndAlso Not String.IsNullOrWhiteSpace(Latitude) AndAlso Val(Longitude) <> 0 AndAlso Val(Latitude) <> 0 AndAlso LastUpdatedDate > DateTime.UtcNow.Subtract(New TimeSpan(365, 0, 0, 0)))
    End Function
End Class
