''' <summary>
''' Stores an application ID, user ID, grant type, scope, issue and expiry dates, and a list of
''' Session objects. Construction stamps IssueDate with the current UTC time and leaves
''' ExpirationDate empty. Sessions starts as an empty list, which the setter can replace outright.
''' </summary>
Public Class Authorization
    Inherits RemarkEntityBase

    Public Sub New()
        ApplicationID = Nothing
        UserID = Nothing
        GrantType = Nothing
        Scope = Nothing
        IssueDate = DateTime.UtcNow
        ExpirationDate = Nothing
    End Sub

    Public Overridable Property ApplicationID As Guid

    Public Overridable Property UserID As Guid

    Public Overridable Property GrantType As String

    Public Overridable Property Scope As String

    Public Overridable Property IssueDate As Date

    Public Overridable Property ExpirationDate As Date?

    Private _sessions As IList(Of Session) = New List(Of Session)
    Public Overridable Property Sessions As IList(Of Session)
        Get
            Return _sessions
        End Get
        Set
            _sessions = Value
        End Set
    End Property
End Class
