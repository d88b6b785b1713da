Imports System.Collections.Generic

''' <summary>
''' Holds the settings for one database field lookup: names, connection details, the list of return
''' fields and a validity flag. The class does no validation itself, and Copy and Reset are the only
''' members that act on all settings together.
''' </summary>
Public Class FieldDB

    ''' <summary>
    ''' Created on first read of ReturnFields.
    ''' </summary>
    Private _ReturnFields As List(Of String) = Nothing
    Private _Name As String
    Private _Catalog As String
    Private _Table As String
    Private _LookupField As String
    Private _ReplaceField As String
    ''' <summary>
    ''' No value is assigned in New, so Type starts at the Integer default of 0, the same value
    ''' Reset restores; the setter accepts any integer without a range check.
    ''' </summary>
    Private _Type As Integer
    Private _Connect As String
    ''' <summary>
    ''' DirectoryBased, DSNBased and DSNName are stored independently, and nothing in the class
    ''' keeps them consistent with each other.
    ''' </summary>
    Private _DirectoryBased As Boolean
    Private _DSNBased As Boolean
    Private _DSNName As String
    Private _User As String
    Private _Password As String
    ''' <summary>
    ''' Valid is never computed here; it changes only through its setter, through Copy, or when
    ''' Reset clears it to False.
    ''' </summary>
    Private _Valid As Boolean

    ''' <summary>
    ''' Every string setting starts empty rather than Nothing.
    ''' </summary>
    Public Sub New()

        _Name = String.Empty
        _Catalog = String.Empty
        _Table = String.Empty
        _LookupField = String.Empty
        _ReplaceField = String.Empty
        _Connect = String.Empty
        _DSNName = String.Empty
        _User = String.Empty
        _Password = String.Empty

    End Sub

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            ' Setters store the value as given, including Nothing, so the empty-string defaults
            ' from New last only until a caller assigns something else.
            _Name = value
        End Set
    End Property

    Public Property Catalog() As String
        Get
            Return _Catalog
        End Get
        Set(ByVal value As String)
            _Catalog = value
        End Set
    End Property

    Public Property Table() As String
        Get
            Return _Table
        End Get
        Set(ByVal value As String)
            _Table = value
        End Set
    End Property

    Public Property LookupField() As String
        Get
            Return _LookupField
        End Get
        Set(ByVal value As String)
            _LookupField = value
        End Set
    End Property

    Public Property ReplaceField() As String
        Get
            Return _ReplaceField
        End Get
        Set(ByVal value As String)
            _ReplaceField = value
        End Set
    End Property

    Public ReadOnly Property ReturnFields() As List(Of String)
        Get
            ' The first read creates the list, so callers never receive Nothing.
            If _ReturnFields Is Nothing Then _ReturnFields = New List(Of String)
            ' This is the object's own list, not a copy, so items a caller adds or removes change
            ' this FieldDB; only Copy produces a separate list.
            Return _ReturnFields
        End Get
    End Property

    Public Property Type() As Integer
        Get
            Return _Type
        End Get
        Set(ByVal value As Integer)
            _Type = value
        End Set
    End Property

    Public Property Connect() As String
        Get
            Return _Connect
        End Get
        Set(ByVal value As String)
            _Connect = value
        End Set
    End Property

    Public Property DirectoryBased() As Boolean
        Get
            Return _DirectoryBased
        End Get
        Set(ByVal value As Boolean)
            _DirectoryBased = value
        End Set
    End Property

    Public Property DSNBased() As Boolean
        Get
            Return _DSNBased
        End Get
        Set(ByVal value As Boolean)
            _DSNBased = value
        End Set
    End Property

    Public Property DSNName() As String
        Get
            Return _DSNName
        End Get
        Set(ByVal value As String)
            _DSNName = value
        End Set
    End Property


    Public Property User() As String
        Get
            Return _User
        End Get
        Set(ByVal value As String)
            _User = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property Valid() As Boolean
        Get
            Return _Valid
        End Get
        Set(ByVal value As Boolean)
            _Valid = value
        End Set
    End Property

    ''' <summary>
    ''' Because the parts are joined with &amp;, a Nothing set through a property counts as empty
    ''' text: Name Nothing, Table "T", Connect "C" gives "|T|C". Two objects that differ only in
    ''' Catalog, DSNName, User or Password therefore get the same id.
    ''' </summary>
    Public Function GetConnectionId() As String

        ' Name "A", Table "T" and Connect "C" give "A|T|C"; catalog, DSN and user settings are
        ' not part of the id.
        Return Name & "|" & Table & "|" & Connect

    End Function

    ''' <summary>
    ''' Reading ReturnFields to build the new list also creates the source's list if it was still
    ''' Nothing, so copying has that side effect on the original. Strings are immutable, so sharing
    ''' their references between the two objects is harmless.
    ''' </summary>
    Public Function Copy() As FieldDB

        ' The private fields can be set directly here because the initializer runs inside the
        ' class.
        Dim clone = New FieldDB() With {._Catalog = Catalog,
                                        ._Connect = Connect,
                                        ._DirectoryBased = DirectoryBased,
                                        ._DSNBased = DSNBased,
                                        ._DSNName = DSNName,
                                        ._LookupField = LookupField,
                                        ._Name = Name,
                                        ._Password = Password,
                                        ._ReplaceField = ReplaceField,
                                        ._ReturnFields = New List(Of String)(ReturnFields),
                                        ._Table = Table,
                                        ._Type = Type,
                                        ._User = User,
                                        ._Valid = Valid}
        Return clone

    End Function

    ''' <summary>
    ''' Unlike New, this leaves ReturnFields as an empty list rather than Nothing, and it sets
    ''' Type back to 0.
    ''' </summary>
    Public Sub Reset()

        _Catalog = String.Empty
        _Connect = String.Empty
        _DirectoryBased = False
        _DSNBased = False
        _DSNName = String.Empty
        _LookupField = String.Empty
        _Name = String.Empty
        _Password = String.Empty
        _ReplaceField = String.Empty
        ' A new list is assigned here rather than clearing the old one. Any list a caller obtained
        ' earlier from ReturnFields keeps its old items and is no longer linked to this object.
        _ReturnFields = New List(Of String)
        _Table = String.Empty
        _Type = 0
        _User = String.Empty
        _Valid = False

    End Sub

End Class
