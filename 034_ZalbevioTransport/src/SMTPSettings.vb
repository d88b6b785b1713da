''' <summary>
''' Holds SMTP server, login, port, SSL and throttle settings with defaults, and each setter records
''' in a private dirty flag that a value has been assigned. No setter checks its input, so any
''' string, port number or rate is stored as given.
''' </summary>
<Microsoft.VisualBasic.ComClass(SMTPSettings.ClassId, SMTPSettings.InterfaceId, SMTPSettings.EventsId)> Public Class SMTPSettings

#Region " COM GUIDs "

    Public Const ClassId As String = "f69c44cc-053b-4b42-8bb1-42d31fe34d2b"
    Public Const InterfaceId As String = "688f2d32-b679-4beb-8e01-2c3edf229593"
    Public Const EventsId As String = "cf93e66b-8dc1-4b18-a8ff-b7ed76e81542"

#End Region

    'Defaults set to these values.
    Private _sServer As String = String.Empty
    Private _UserName As String = String.Empty
    Private _Password As String = String.Empty
    ''' <summary>
    ''' Port defaults to 25, the standard SMTP port, and is not changed when EnableSSL is switched
    ''' on.
    ''' </summary>
    Private _Port As Integer = 25
    ''' <summary>
    ''' ThrottleRate starts at 500; this class gives it no unit and no bounds.
    ''' </summary>
    Private _ThrottleRate As Integer = 500
    Private _EnableSSL As Boolean = False
    ''' <summary>
    ''' UseDefaultCredentials and the UserName and Password values are stored independently, and
    ''' nothing here stops both from being set.
    ''' </summary>
    Private _UseDefaultCredentials As Boolean = False

    'Flag whether dirty.
    Private _Dirty As Boolean = False

    Public Property EnableSSL() As Boolean
        Get
            Return Me._EnableSSL
        End Get
        Set(ByVal value As Boolean)
            Me._EnableSSL = value
            Me._Dirty = True
        End Set
    End Property

    Public Property ThrottleRate() As Integer
        Get
            '6.4.4.5
            Return Me._ThrottleRate
        End Get
        Set(ByVal value As Integer)

            Me._ThrottleRate = value
            Me._Dirty = True

        End Set
    End Property

    ''' <summary>
    ''' Server starts as an empty string rather than Nothing, so reading it before any assignment
    ''' yields an empty string.
    ''' </summary>
    Public Property Server() As String
        Get
            Return Me._sServer
        End Get
        Set(ByVal value As String)
            Me._sServer = value
            Me._Dirty = True
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return Me._UserName
        End Get
        Set(ByVal value As String)
            Me._UserName = value
            Me._Dirty = True
        End Set
    End Property

    Public Property Password() As String
        Get
            Return Me._Password
        End Get
        Set(ByVal value As String)
            Me._Password = value
            Me._Dirty = True
        End Set
    End Property

    Public Property UseDefaultCredentials() As Boolean
        Get
            Return Me._UseDefaultCredentials
        End Get
        Set(ByVal value As Boolean)
            Me._UseDefaultCredentials = value
            Me._Dirty = True
        End Set
    End Property

    Public Property Port() As Integer
        Get
            Return Me._Port
        End Get
        Set(ByVal value As Integer)
            Me._Port = value
            Me._Dirty = True
        End Set
    End Property

End Class
