' Exposes a scaled-score definition to COM by wrapping a Zalbevio.Remark.Analysis.ScaledScore. Its
' settings pass straight through: name, value type, primary and secondary criteria, objective IDs
' and precision. Related objects such as Properties and DB come back in new wrapper instances on
' every read. Validation, string conversion, clearing and disposal are also delegated. Validate
' first unwraps an optional Key wrapper before the call.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
<ComClass(ScaledScore.ClassId, ScaledScore.InterfaceId, ScaledScore.EventsId)>
Public Class ScaledScore
    Implements IDisposable
    ''' <summary>
    ''' COM identifiers for the ComClass attribute; COM clients bind to these values.
    ''' </summary>
    Public Const ClassId As String = "1a4e7978-25d7-44d3-b61c-766c002fa5fd"
    Public Const InterfaceId As String = "3567caef-ed3c-4d4e-924e-a7f4afb68588"
    Public Const EventsId As String = "b8331929-a11b-4f5d-80fe-3974fe27c320"

    Private _Base As Zalbevio.Remark.Analysis.ScaledScore
    Sub New()
        Me.New(New Zalbevio.Remark.Analysis.ScaledScore)
    End Sub

    ''' <summary>
    ''' Keeps the given instance by reference, so changes made through this wrapper are visible to
    ''' its other holders.
    ''' </summary>
    Sub New(scaledScore As Zalbevio.Remark.Analysis.ScaledScore)
        _Base = scaledScore
    End Sub
    ''' <summary>
    ''' Hidden from COM so only the wrapper surface is exposed; code in this assembly can still
    ''' reach the underlying object.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Zalbevio.Remark.Analysis.ScaledScore
        Get
            Return _Base
        End Get
    End Property

    ReadOnly Property Properties As Properties
        Get
            Return New Properties(_Base.Properties)
        End Get
    End Property
    ''' <summary>
    ''' Key to select the scaled score
    ''' </summary>
    Public Property Name As String
        Get
            Return _Base.Name
        End Get
        Set(value As String)
            _Base.Name = value
        End Set
    End Property
    ''' <summary>
    ''' Each read builds a new ScaledScoreDB wrapper around whatever _Base.DB returns.
    ''' </summary>
    ReadOnly Property DB As ScaledScoreDB
        Get
            Return New ScaledScoreDB(_Base.DB)
        End Get
    End Property
    Public Property ValueType As Key.RQSScaledScoreValues
        Get
            Return _Base.ValueType
        End Get
        Set(value As Key.RQSScaledScoreValues)
            _Base.ValueType = value
        End Set
    End Property
    Public Property CriteriaPrimary As Key.RQSScaledScoreCriteria
        Get
            Return _Base.CriteriaPrimary
        End Get
        Set(value As Key.RQSScaledScoreCriteria)
            _Base.CriteriaPrimary = value
        End Set
    End Property
    Public Property CriteriaSecondary As Key.RQSScaledScoreCriteria
        Get
            Return _Base.CriteriaSecondary
        End Get
        Set(value As Key.RQSScaledScoreCriteria)
            _Base.CriteriaSecondary = value
        End Set
    End Property
    Public Property ObjectivePrimaryID As String
        Get
            Return _Base.ObjectivePrimaryID
        End Get
        Set(value As String)
            _Base.ObjectivePrimaryID = value
        End Set
    End Property
    Public Property ObjectiveSecondaryID As String
        Get
            Return _Base.ObjectiveSecondaryID
        End Get
        Set(value As String)
            _Base.ObjectiveSecondaryID = value
        End Set
    End Property
    Public Property Precision As Integer
        Get
            Return _Base.Precision
        End Get
        Set(value As Integer)
            _Base.Precision = value
        End Set
    End Property
    ReadOnly Property IsValid As Boolean
        Get
            ' Calls Validate with all of its defaults: no key, not for a learning objective, and
            ' throwException False.
            Return Validate()
        End Get
    End Property
    Public Function Copy() As ScaledScore
        Return New ScaledScore(_Base.Copy())
    End Function

    Public Function Validate(Optional key As Object = Nothing, Optional forLearningObjective As Boolean = False, Optional throwException As Boolean = False) As Boolean
        Dim o As Zalbevio.Remark.Analysis.Key = Nothing
        ' Nothing is passed on to the base as Nothing. Any other argument that is not a Key
        ' wrapper makes CType throw InvalidCastException before validation runs.
        If key IsNot Nothing Then
            o = CType(key, Key).Base
        End If
        Return _Base.Validate(o, forLearningObjective, throwException)
    End Function
    Public Sub Clear()
        _Base.Clear()
    End Sub
    ''' <summary>
    ''' The default delimiter is = and the default item delimiter is a tab; both go to the
    ''' underlying ToString unchanged.
    ''' </summary>
    Public Function ToString(Optional delimiter As String = "=", Optional itemDelimter As String = vbTab) As String
        Return _Base.ToString(delimiter, itemDelimter)
    End Function
    ''' <summary>
    ''' The default delimiter here is a tab, which matches ToString's default item delimiter and not
    ''' its = delimiter.
    ''' </summary>
    Public Sub FromString(scaledScore As String, Optional delimiter As String = vbTab)
        _Base.FromString(scaledScore, delimiter)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Pour détecter les appels redondants

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Checking the flag first makes a repeated Dispose call do nothing; the flag is set even
        ' when disposing is False.
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the underlying object is released, because the wrapper holds no other
                ' disposable state.
                _Base.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Ce code a été ajouté par Visual Basic pour activer l'interface Dispose afin qu'un utilisateur puisse correctement effectuer l'élimination.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne modifiez pas ce code. Mettez le code de nettoyage dans Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
