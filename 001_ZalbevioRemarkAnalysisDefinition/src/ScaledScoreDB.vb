' Exposes a scaled-score database definition to COM clients by wrapping an Analysis.ScaledScoreDB
' held in a private field. Every property getter and setter forwards straight to the wrapped
' object, so the wrapper keeps no state of its own and does no checking. Copy and Reset also
' forward, and Copy wraps its result in a new wrapper. Other types in the assembly reach the
' wrapped object through the Friend Base property.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
Imports Zalbevio.Remark.Analysis.Definition

''' <summary>
''' The three constants below are the class, interface and events identifiers registered for COM;
''' clients bound to them stop working if they change.
''' </summary>
<ComClass(ScaledScoreDB.ClassId, ScaledScoreDB.InterfaceId, ScaledScoreDB.EventsId)>
Public Class ScaledScoreDB

    Public Const ClassId As String = "e492adf2-b8e2-43ea-ac5c-5e6d1bea9106"
    Public Const InterfaceId As String = "b6af2806-8cf2-4885-848f-69c20aefda55"
    Public Const EventsId As String = "edcea2ed-b912-42ca-b9ee-938becea339e"

    ''' <summary>
    ''' The wrapped definition; every public member reads or writes it, so it must not be Nothing.
    ''' </summary>
    Private _Base As Analysis.ScaledScoreDB

    ''' <summary>
    ''' Creates a fresh wrapped definition, so a COM client that instantiates the class directly
    ''' gets a usable object.
    ''' </summary>
    Public Sub New()
        Me.New(New Analysis.ScaledScoreDB)
    End Sub

    ''' <summary>
    ''' Wraps the given definition as it stands; properties set later through this wrapper are
    ''' written to that object.
    ''' </summary>
    Public Sub New(scaledScoreDB As Analysis.ScaledScoreDB)
        _Base = scaledScoreDB
    End Sub

    ''' <summary>
    ''' Hidden from COM so only code in this assembly can unwrap the definition, for example to
    ''' store it in another wrapped structure.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.ScaledScoreDB
        Get
            Return _Base
        End Get
    End Property


    Public Property Name As String
        Get
            Return _Base.Name
        End Get
        Set(value As String)
            _Base.Name = value
        End Set
    End Property
    Public Property Catalog As String
        Get
            Return _Base.Catalog
        End Get
        Set(value As String)
            _Base.Catalog = value
        End Set
    End Property
    Public Property Table As String
        Get
            Return _Base.Table
        End Get
        Set(value As String)
            _Base.Table = value
        End Set
    End Property

    Public Property MinFieldPrimary As String
        Get
            Return _Base.MinFieldPrimary
        End Get
        Set(value As String)
            _Base.MinFieldPrimary = value
        End Set
    End Property
    Public Property MaxFieldPrimary As String
        Get
            Return _Base.MaxFieldPrimary
        End Get
        Set(value As String)
            _Base.MaxFieldPrimary = value
        End Set
    End Property
    Public Property MinFieldSecondary As String
        Get
            Return _Base.MinFieldSecondary
        End Get
        Set(value As String)
            _Base.MinFieldSecondary = value
        End Set
    End Property
    Public Property MaxFieldSecondary As String
        Get
            Return _Base.MaxFieldSecondary
        End Get
        Set(value As String)
            _Base.MaxFieldSecondary = value
        End Set
    End Property
    Public Property ScoreField As String
        Get
            Return _Base.ScoreField
        End Get
        Set(value As String)
            _Base.ScoreField = value
        End Set
    End Property
    Public Property ScoreGrade As String
        Get
            Return _Base.ScoreGrade
        End Get
        Set(value As String)
            _Base.ScoreGrade = value
        End Set
    End Property

    ''' <summary>
    ''' The integer is passed through unchanged, and the wrapped object decides what each value
    ''' means.
    ''' </summary>
    Public Property DBType As Integer
        Get
            Return _Base.DBType
        End Get
        Set(value As Integer)
            _Base.DBType = value
        End Set
    End Property
    Public Property Connect As String
        Get
            Return _Base.Connect
        End Get
        Set(value As String)
            _Base.Connect = value
        End Set
    End Property
    Public Property DirectoryBased As Boolean
        Get
            Return _Base.DirectoryBased
        End Get
        Set(value As Boolean)
            _Base.DirectoryBased = value
        End Set
    End Property
    Public Property DSNBased As Boolean
        Get
            Return _Base.DSNBased
        End Get
        Set(value As Boolean)
            _Base.DSNBased = value
        End Set
    End Property
    Public Property DSNName As String
        Get
            Return _Base.DSNName
        End Get
        Set(value As String)
            _Base.DSNName = value
        End Set
    End Property
    Public Property User As String
        Get
            Return _Base.User
        End Get
        Set(value As String)
            _Base.User = value
        End Set
    End Property
    Public Property Password As String
        Get
            Return _Base.Password
        End Get
        Set(value As String)
            _Base.Password = value
        End Set
    End Property
    ''' <summary>
    ''' Writable as well as readable, so a client can set the flag directly rather than it being
    ''' computed here.
    ''' </summary>
    Public Property Valid As Boolean
        Get
            Return _Base.Valid
        End Get
        Set(value As Boolean)
            _Base.Valid = value
        End Set
    End Property

    ''' <summary>
    ''' The duplicate comes from the wrapped object's own Copy, and the result gets a new wrapper
    ''' around it.
    ''' </summary>
    Public Function Copy() As ScaledScoreDB
        Return New ScaledScoreDB(_Base.Copy)
    End Function

    ''' <summary>
    ''' Clearing is done by the wrapped object; the wrapper has nothing of its own to clear.
    ''' </summary>
    Public Sub Reset()
        _Base.Reset()
    End Sub

End Class
