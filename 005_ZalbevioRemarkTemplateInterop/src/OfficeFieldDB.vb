' Exposes a FieldDB database-lookup definition to COM through a wrapper that holds one FieldDB in
' Base and keeps no state of its own. Each property reads or writes the matching FieldDB member.
' Because Base is hidden from COM, COM callers reach the FieldDB only through these forwarders,
' while .NET code can use Base directly. The parameterless constructor creates a fresh FieldDB,
' and the other constructor wraps one supplied by the caller.
Imports System.Runtime.InteropServices

<ComClass(OfficeFieldDB.ClassId, OfficeFieldDB.InterfaceId, OfficeFieldDB.EventsId)>
Public Class OfficeFieldDB
    ''' <summary>
    ''' These are the fixed COM identities for the class, its interface and its event interface, and
    ''' they are passed to ComClass above. Changing them makes this a different COM class to clients
    ''' that are already registered.
    ''' </summary>
    Public Const ClassId As String = "528177ec-da7c-46b2-9044-9f413ff1b40d"
    Public Const InterfaceId As String = "eab20b58-01c6-4b79-ae78-6030cd11376e"
    Public Const EventsId As String = "5d56efce-02ef-4103-b990-ada34390f538"

    <ComVisible(False)>
    Public ReadOnly Property Base() As FieldDB

    Sub New()
        Me.New(New FieldDB())
    End Sub

    ''' <summary>
    ''' Stores db in the backing field of the read-only Base property. Every other constructor path
    ''' ends here, so Base is never left unset.
    ''' </summary>
    Sub New(ByVal db As FieldDB)
        Me._Base = db
    End Sub

    Public Property Name() As String
        Get
            Return Base.Name
        End Get
        Set(ByVal value As String)
            Base.Name = value
        End Set
    End Property

    Public Property Catalog() As String
        Get
            Return Base.Catalog
        End Get
        Set(ByVal value As String)
            Base.Catalog = value
        End Set
    End Property

    Public Property Table() As String
        Get
            Return Base.Table
        End Get
        Set(ByVal value As String)
            Base.Table = value
        End Set
    End Property

    Public Property LookupField() As String
        Get
            Return Base.LookupField
        End Get
        Set(ByVal value As String)
            Base.LookupField = value
        End Set
    End Property

    Public Property ReplaceField() As String
        Get
            Return Base.ReplaceField
        End Get
        Set(ByVal value As String)
            Base.ReplaceField = value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so the list itself cannot be replaced. Each read builds a new
    ''' OfficeStringList around Base.ReturnFields, so two reads return two distinct wrapper objects.
    ''' </summary>
    Public ReadOnly Property ReturnFields() As OfficeStringList
        Get
            Return New OfficeStringList(Base.ReturnFields)
        End Get
    End Property

    ''' <summary>
    ''' COM sees this as DBType, but it is backed by FieldDB.Type and passed as a plain Integer with
    ''' no range check here.
    ''' </summary>
    Public Property DBType() As Integer
        Get
            Return Base.Type
        End Get
        Set(ByVal value As Integer)
            Base.Type = value
        End Set
    End Property

    Public Property Connect() As String
        Get
            Return Base.Connect
        End Get
        Set(ByVal value As String)
            Base.Connect = value
        End Set
    End Property

    Public Property DirectoryBased() As Boolean
        Get
            Return Base.DirectoryBased
        End Get
        Set(ByVal value As Boolean)
            Base.DirectoryBased = value
        End Set
    End Property

    Public Property DSNBased() As Boolean
        Get
            Return Base.DSNBased
        End Get
        Set(ByVal value As Boolean)
            Base.DSNBased = value
        End Set
    End Property

    Public Property DSNName() As String
        Get
            Return Base.DSNName
        End Get
        Set(ByVal value As String)
            Base.DSNName = value
        End Set
    End Property

    Public Property User() As String
        Get
            Return Base.User
        End Get
        Set(ByVal value As String)
            Base.User = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return Base.Password
        End Get
        Set(ByVal value As String)
            Base.Password = value
        End Set
    End Property

    Public Property Valid() As Boolean
        Get
            Return Base.Valid
        End Get
        Set(ByVal value As Boolean)
            Base.Valid = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps whatever FieldDB.Copy returns in a new OfficeFieldDB, so the result never shares this
    ''' wrapper.
    ''' </summary>
    Public Function Copy() As OfficeFieldDB
        Return New OfficeFieldDB(Base.Copy())
    End Function

    Public Sub Reset()
        Base.Reset()
    End Sub

    Public Function GetConnectionId() As String
        Return Base.GetConnectionId()
    End Function

End Class
