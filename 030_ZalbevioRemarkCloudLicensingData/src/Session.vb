''' <summary>
''' Ties a session to an application, a user and an Authorization, with a source address and an
''' optional UTC expiry. It also reports how long the session has left. AuthorizationID can be set
''' only from this class or a subclass.
''' </summary>
<Serializable>
Public Class Session
    Inherits RemarkEntityBase

    Private _authorizationID As Guid = Nothing

    Public Sub New()
        ApplicationID = Nothing
        UserID = Nothing
        SourceAddress = Nothing
        ExpirationDate = Nothing
        Authorization = Nothing
    End Sub

    Public Overridable Property ApplicationID As Guid

    Public Overridable Property AuthorizationID As Guid
        Get
            Return _authorizationID
        End Get
        Protected Set(value As Guid)
            _authorizationID = value
        End Set
    End Property

    Public Overridable Property UserID As Guid

    Public Overridable Property SourceAddress As String

    Public Overridable Property ExpirationDate As Date?

    Public Overridable Property Authorization As Authorization

    ''' <summary>
    ''' Returns zero once the session has expired and TimeSpan.MaxValue when no expiry is set. For
    ''' example, an expiry of 10:30 UTC checked at 10:00 gives 30 minutes.
    ''' </summary>
    Public Overridable Function TimeToExpiration() As TimeSpan
        If ExpirationDate.HasValue Then
            If DateTime.UtcNow >= ExpirationDate.Value Then
                Return New TimeSpan(0)
            End If

            Return ExpirationDate.Value.Subtract(DateTime.UtcNow)
        End If

        Return TimeSpan.MaxValue
    End Function

    Public Overridable Function IsExpired() As Boolean
        If ExpirationDate.HasValue Then
            ' An expiry equal to the current time counts as expired, which matches the zero that
            ' TimeToExpiration returns at that instant.
            Return (ExpirationDate <= DateTime.UtcNow).Value
        End If

        Return False
    End Function

End Class
