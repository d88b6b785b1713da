Option Strict On
Option Explicit On
Imports System

''' <summary>
''' A class that represents a Feature (Enhancement) object in the system
''' </summary>
''' <history>
''' </history>
<Serializable()>
Public Class Feature

    Inherits RemarkEntityBase

    ''' <summary>
    ''' Identifier of the owning product, stored separately from the Product reference below, so
    ''' setting one never updates the other and callers must keep the two consistent.
    ''' </summary>
    Private _ProductID As Guid
    Public Overridable Property ProductID() As Guid
        Get
            Return Me._ProductID
        End Get
        Set(ByVal value As Guid)
            Me._ProductID = value
        End Set
    End Property

    ''' <summary>
    ''' Starts as Nothing, and as a field of a Serializable class any assigned Product is serialized
    ''' along with this Feature.
    ''' </summary>
    Private _Product As Product = Nothing
    Public Overridable Property Product() As Product
        Get
            Return Me._Product
        End Get
        Set(ByVal value As Product)
            Me._Product = value
        End Set
    End Property

    ''' <summary>
    ''' No range check is made, so any Integer, including zero or a negative, is stored as given.
    ''' </summary>
    Private _FeatureNumber As Integer
    Public Overridable Property FeatureNumber() As Integer
        Get
            Return Me._FeatureNumber
        End Get
        Set(ByVal value As Integer)
            Me._FeatureNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Name and Description start as Nothing rather than an empty string, so readers must handle a
    ''' null value.
    ''' </summary>
    Private _Name As String = Nothing
    Public Overridable Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal value As String)
            Me._Name = value
        End Set
    End Property

    Private _Description As String = Nothing
    Public Overridable Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            Me._Description = value
        End Set
    End Property

    ''' <summary>
    ''' Both flags default to False, so a new Feature is off and not static until set.
    ''' </summary>
    Private _IsOn As Boolean = False
    Public Overridable Property IsOn() As Boolean
        Get
            Return Me._IsOn
        End Get
        Set(ByVal value As Boolean)
            Me._IsOn = value
        End Set
    End Property

    Private _IsStatic As Boolean = False
    Public Overridable Property IsStatic() As Boolean
        Get
            Return Me._IsStatic
        End Get
        Set(ByVal value As Boolean)
            Me._IsStatic = value
        End Set
    End Property

End Class
