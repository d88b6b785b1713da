' Records one activation request, tied to a product and a license by both an ID and a navigation
' property, with the requesting machine's details and the activation state and dates.
Option Strict On
Option Explicit On

<Serializable()>
Public Class Activation
    Inherits RemarkEntityBase

    Public Sub New()
        SerialNumber = Nothing
        AuthenticationCode = Nothing
        Fingerprint = Nothing
        SystemName = Nothing
        SystemDomain = Nothing
        ' The request time is stamped in UTC when the object is built, so a record that never sets
        ' it keeps its construction moment.
        RequestTimeStamp = DateTime.UtcNow
        DateActivated = Nothing
        DateDeactivated = Nothing
        IsActivated = False
    End Sub

    Public Overridable Property ProductID As Guid
    Public Overridable Property Product As Product = Nothing
    Public Overridable Property LicenseID As Guid
    Public Overridable Property License As License = Nothing
    Public Overridable Property SerialNumber As String
    Public Overridable Property AuthenticationCode As String
    Public Overridable Property Fingerprint As String
    Public Overridable Property SystemName As String
    Public Overridable Property SystemDomain As String
    Public Overridable Property RequestTimeStamp As Date
    ''' <summary>
    ''' These dates are nullable so that a record not yet activated or deactivated can hold no date.
    ''' </summary>
    Public Overridable Property DateActivated As Date?
    Public Overridable Property DateDeactivated As Date?
    Public Overridable Property IsActivated As Boolean
    Public Overridable Property MaxDaysBetweenConfirmations As Integer
End Class
