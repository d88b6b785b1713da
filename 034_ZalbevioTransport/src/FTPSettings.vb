''' <summary>
''' Holds FTP connection and transfer settings as simple properties with built-in defaults, and
''' tracks whether any of them have been changed. Every setter except ShowFTPSites and DefaultsDirty
''' raises the shared dirty flag, and DefaultsDirty lets a caller read that flag or reset it. No
''' property checks its value except FileLockTimeOut, which ignores non-positive input.
''' </summary>
<Microsoft.VisualBasic.ComClass(FTPSettings.ClassId, FTPSettings.InterfaceId, FTPSettings.EventsId)> Public Class FTPSettings

#Region " COM GUIDs "

    Public Const ClassId As String = "12bedf06-d5e0-4386-a07e-bde63bafa616"
    Public Const InterfaceId As String = "2e151251-0da8-4733-a575-98ad880aac0c"
    Public Const EventsId As String = "1e8a149f-e53e-481f-a533-1d30d6a68517"

#End Region

    'Instances set as the default values.
    Private _Sites As String = String.Empty
    Private _ServerAddress As String = String.Empty
    Private _Username As String = String.Empty
    Private _Password As String = String.Empty
    ''' <summary>
    ''' TransferType and FileExistsAction are stored as bare integers starting at 0; this class
    ''' gives them no range or meaning.
    ''' </summary>
    Private _TransferType As Integer = 0
    Private _TargetDirectory As String = String.Empty
    Private _FileExistsAction As Integer = 0
    Private _MaxFileSize As Double = 50
    ''' <summary>
    ''' Int16 caps the timeout at 32767, and the setter keeps it above zero.
    ''' </summary>
    Private _FileLockTimeOut As Int16 = 30

    'Flag set when any of the values are dirty.
    Private _Dirty As Boolean = False
    'Whether to show the FTP Form.
    Private _ShowFTPSites As Boolean = False

    ''' <summary>
    ''' Changing this display flag does not mark the settings dirty, unlike the connection and
    ''' transfer values.
    ''' </summary>
    Public Property ShowFTPSites() As Boolean
        Get
            Return _ShowFTPSites
        End Get
        Set(ByVal value As Boolean)
            _ShowFTPSites = value
        End Set
    End Property

    Public Property Username() As String
        Get
            Return Me._Username
        End Get
        Set(ByVal value As String)
            ' The flag is raised on every assignment, even when the new value equals the old one.
            Me._Username = value
            Me._Dirty = True
        End Set
    End Property


    Public Property TransferType() As Integer
        Get
            Return Me._TransferType
        End Get
        Set(ByVal value As Integer)
            Me._TransferType = value
            Me._Dirty = True
        End Set
    End Property

    Public Property TargetDirectory() As String
        Get
            Return Me._TargetDirectory
        End Get
        Set(ByVal value As String)
            Me._TargetDirectory = value
            Me._Dirty = True
        End Set
    End Property

    Public Property ServerAddress() As String
        Get
            Return Me._ServerAddress
        End Get
        Set(ByVal value As String)
            Me._ServerAddress = value
            Me._Dirty = True
        End Set
    End Property

    Public Property Sites() As String
        Get
            Return Me._Sites
        End Get
        Set(ByVal value As String)
            Me._Sites = value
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

    Public Property MaxFileSize() As Double
        Get
            Return Me._MaxFileSize
        End Get
        Set(ByVal value As Double)
            Me._MaxFileSize = value
            Me._Dirty = True
        End Set
    End Property

    Public Property FileLockTimeOut() As Int16
        Get
            Return Me._FileLockTimeOut
        End Get
        Set(ByVal value As Int16)

            ' Zero or negative values are dropped silently: setting 0 or -5 leaves the timeout at
            ' its previous value, 30 by default, and leaves the dirty flag as it was.
            If (value > 0) Then
                Me._FileLockTimeOut = value
                Me._Dirty = True
            End If

        End Set
    End Property

    Public Property FileExistsAction() As Integer
        Get
            Return Me._FileExistsAction
        End Get
        Set(ByVal value As Integer)
            Me._FileExistsAction = value
            Me._Dirty = True
        End Set
    End Property

    ''' <summary>
    ''' Assigning False starts change tracking afresh, so a later setter call can be told apart from
    ''' earlier ones.
    ''' </summary>
    Public Property DefaultsDirty() As Boolean
        Get
            Return Me._Dirty
        End Get
        Set(ByVal value As Boolean)
            Me._Dirty = value
        End Set
    End Property

End Class
