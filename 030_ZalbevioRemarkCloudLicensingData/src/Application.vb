Option Strict On
Option Explicit On

Imports System.Collections.Concurrent

Public Class Application
    Inherits RemarkEntityBase

    Public Sub New()
        Name = Nothing
        Type = Nothing
        GrantTypes = Nothing
        SecretSalt = Nothing
        Secret = Nothing
        TokenLifetimeSeconds = Nothing
        AuthorizationLifetimeMinutes = Nothing
        AllowRefreshTokens = True
        RequireScope = True
        UsesSessions = True
        ' New applications start inactive and unable to send notifications. Refresh tokens,
        ' required scope and sessions start enabled.
        IsActive = False
        CanSendNotifications = False
    End Sub

#Region "Application Properties"

    ''' <summary>
    ''' The name of the app as it will show in the portal
    ''' </summary>
    Public Overridable Property Name As String
    ''' <summary>
    ''' What type of the app this is.
    ''' </summary>
    Public Overridable Property Type As String
    Public Overridable Property GrantTypes As String

    Public Overridable Property SecretSalt As String
    ''' <summary>
    ''' Secret and SecretSalt start as Nothing. This class does not set or check how they relate
    ''' to each other.
    ''' </summary>
    Public Overridable Property Secret As String

    ''' <summary>
    ''' Both lifetimes are nullable and start as Nothing, so code reading them must handle the
    ''' unset case rather than assume a number.
    ''' </summary>
    Public Overridable Property TokenLifetimeSeconds As Integer?
    Public Overridable Property AuthorizationLifetimeMinutes As Integer?
    ''' <summary>
    ''' Indicates if refresh tokens are enabled for this application
    ''' </summary>
    Public Overridable Property AllowRefreshTokens As Boolean

    Public Overridable Property RequireScope As Boolean

    Public Overridable Property UsesSessions As Boolean
    Public Overridable Property IsActive As Boolean

    Public Overridable Property CanSendNotifications As Boolean
#End Region

End Class
