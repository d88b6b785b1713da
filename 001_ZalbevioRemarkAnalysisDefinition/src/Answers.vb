Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Analysis
Imports RSD = Zalbevio.Remark.Analysis.Key.RQSDataType

#Region "Answer"
''' <summary>
''' COM-visible wrapper around an analysis Answer (a response choice of a question).
''' </summary>
<ComClass(Answer.ClassId, Answer.InterfaceId, Answer.EventsId)>
Public Class Answer
    Implements IDisposable

    ''' <summary>
    ''' ComClass takes these three constants as the COM class, interface and event-interface
    ''' identifiers. COM clients bind to these values, so they must stay fixed once clients exist.
    ''' </summary>
    Public Const ClassId As String = "655b54ae-4f8a-4c8a-ae94-15fb791cdd1f"
    Public Const InterfaceId As String = "7bbddd92-5ae9-43f5-8eb8-bc5bdb035805"
    Public Const EventsId As String = "7e552b67-0028-4544-a307-ae3171e3be89"

    ''' <summary>
    ''' The wrapper holds no state of its own. Every property reads and writes through this object,
    ''' so two wrappers over the same base see each other's changes.
    ''' </summary>
    Private ReadOnly _Base As Analysis.Answer

    ''' <summary>
    ''' COM needs a public parameterless constructor to create the class. This one starts from a
    ''' fresh Analysis.Answer.
    ''' </summary>
    Public Sub New()
        Me.New(New Analysis.Answer)
    End Sub
    Public Sub New(answer As Analysis.Answer)
        _Base = answer
    End Sub

    ''' <summary>
    ''' ComVisible(False) keeps the wrapped object off the COM interface. Code in this assembly uses
    ''' it to unwrap values, as Answers.Item's setter and Answers.Add do.
    ''' </summary>
    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Answer
        Get
            Return _Base
        End Get
    End Property

    Public Property Value As String
        Get
            Return _Base.Value
        End Get
        Set(value As String)
            _Base.Value = value
        End Set
    End Property
    Public Property Code As String
        Get
            Return _Base.Code
        End Get
        Set(value As String)
            _Base.Code = value
        End Set
    End Property
    ''' <summary>
    ''' Builds a new Properties wrapper on every read. Two reads are different objects by reference
    ''' even though both wrap what _Base.Properties returns.
    ''' </summary>
    Public ReadOnly Property Properties As Properties
        Get
            Return New Properties(_Base.Properties)
        End Get
    End Property

    ''' <summary>
    ''' Wraps the base's copy in a new wrapper. How deep the copy goes is decided by
    ''' Analysis.Answer.Copy, not here.
    ''' </summary>
    Public Function Copy() As Answer
        Return New Answer(_Base.Copy)
    End Function
    ''' <summary>
    ''' Turns a plain choice into a CorrectAnswer wrapper over the result of the base's
    ''' CopyAsCorrect. Points can then be set on it.
    ''' </summary>
    Public Function CopyAsCorrect() As CorrectAnswer
        Return New CorrectAnswer(_Base.CopyAsCorrect)
    End Function

    ''' <summary>
    ''' Disposal passes straight to the wrapped object. Any other wrapper built over the same base
    ''' object is affected too.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _Base.Dispose()
    End Sub
End Class
#End Region

#Region "CorrectAnswer"
''' <summary>
''' COM-visible wrapper around an analysis CorrectAnswer: a correct response and its points.
''' </summary>
<ComClass(CorrectAnswer.ClassId, CorrectAnswer.InterfaceId, CorrectAnswer.EventsId)>
Public Class CorrectAnswer
    Implements IDisposable

    Public Const ClassId As String = "8161d280-3130-4c83-96ed-a8fad021ebaa"
    Public Const InterfaceId As String = "6ec9c7e0-f36b-499a-8e4d-8f787bfab128"
    Public Const EventsId As String = "40edaea8-09c5-474d-8d1e-c718e637adfd"

    Private ReadOnly _Base As Analysis.CorrectAnswer

    Public Sub New()
        Me.New(New Analysis.CorrectAnswer)
    End Sub
    Public Sub New(correctAnswer As Analysis.CorrectAnswer)
        _Base = correctAnswer
    End Sub

    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.CorrectAnswer
        Get
            Return _Base
        End Get
    End Property

    Public Property Value As String
        Get
            Return _Base.Value
        End Get
        Set(value As String)
            _Base.Value = value
        End Set
    End Property
    Public Property Code As String
        Get
            Return _Base.Code
        End Get
        Set(value As String)
            _Base.Code = value
        End Set
    End Property
    ''' <summary>
    ''' Points passes through as a Double with no range check at this layer.
    ''' </summary>
    Public Property Points As Double
        Get
            Return _Base.Points
        End Get
        Set(value As Double)
            _Base.Points = value
        End Set
    End Property
    Public ReadOnly Property Properties As Properties
        Get
            Return New Properties(_Base.Properties)
        End Get
    End Property

    Public Function Copy() As CorrectAnswer
        Return New CorrectAnswer(_Base.Copy)
    End Function

    ''' <summary>
    ''' As with Answer, disposing the wrapper disposes the shared base object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _Base.Dispose()
    End Sub
End Class
#End Region

#Region "Answers"
''' <summary>
''' COM-visible wrapper around the analysis Answers collection; entries cross the boundary as
''' Answer wrappers.
''' </summary>
<ComClass(Answers.ClassId, Answers.InterfaceId, Answers.EventsId)>
Public Class Answers
    Implements IDisposable

    Public Const ClassId As String = "f27e6a45-5af6-43f1-a094-877480a0239f"
    Public Const InterfaceId As String = "4a073d9b-0c14-4713-a2a9-a9e3bebadcf8"
    Public Const EventsId As String = "4ba3d88f-5983-443d-b890-76ff76c03cde"

    Private ReadOnly _Base As Analysis.Answers

    Public Sub New()
        Me.New(New Analysis.Answers)
    End Sub
    Public Sub New(answers As Analysis.Answers)
        _Base = answers
    End Sub

    <ComVisible(False)>
    Friend ReadOnly Property Base As Analysis.Answers
        Get
            Return _Base
        End Get
    End Property

    ''' <summary>
    ''' Count, Keys, DataType, HasAny and FirstKey return the base's values unchanged, so COM
    ''' callers see exactly what Analysis.Answers reports.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return _Base.Count
        End Get
    End Property
    ''' <summary>
    ''' The id is an Object, so a COM caller may pass any variant type; how it is resolved is up to
    ''' the base indexer. The getter builds a new Answer wrapper on each read.
    ''' </summary>
    Default Public Property Item(ByVal id As Object) As Answer
        Get
            Return New Answer(_Base(id))
        End Get
        Set(ByVal value As Answer)
            ' Checking Nothing first gives the caller an ArgumentNullException that names the
            ' parameter. Without it, value.Base would throw a NullReferenceException.
            If value Is Nothing Then Throw New ArgumentNullException("value")
            _Base(id) = value.Base
        End Set
    End Property
    Public ReadOnly Property Keys() As String()
        Get
            Return _Base.Keys
        End Get
    End Property
    Public ReadOnly Property DataType As RSD
        Get
            Return _Base.DataType
        End Get
    End Property
    Public ReadOnly Property HasAny() As Boolean
        Get
            Return _Base.HasAny
        End Get
    End Property
    ''' <summary>
    ''' Wraps _Base.First in a new Answer on each read without consulting HasAny. What an empty
    ''' collection yields is therefore decided by Analysis.Answers.
    ''' </summary>
    Public ReadOnly Property First() As Answer
        Get
            Return New Answer(_Base.First)
        End Get
    End Property
    Public ReadOnly Property FirstKey() As String
        Get
            Return _Base.FirstKey
        End Get
    End Property

    ''' <summary>
    ''' The key is typed String here, while the before and after positions stay Object. Both
    ''' positions default to Nothing and pass through untouched.
    ''' </summary>
    Public Sub Add(ByVal id As String, ByVal value As Answer, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        If value Is Nothing Then Throw New ArgumentNullException("value")
        _Base.Add(id, value.Base, beforeKey, afterKey)
    End Sub
    Public Sub Remove(ByVal id As Object)
        _Base.Remove(id)
    End Sub
    ''' <summary>
    ''' RemoveAll is the COM-facing name for the base's Clear.
    ''' </summary>
    Public Sub RemoveAll()
        _Base.Clear()
    End Sub
    Public Function Exists(ByVal id As Object) As Boolean
        Return _Base.Exists(id)
    End Function
    ''' <summary>
    ''' Returns the key of the match, not an Answer. Matching is case-sensitive unless the caller
    ''' passes False.
    ''' </summary>
    Public Function FindByValue(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return _Base.FindByValue(value, caseSensitive)
    End Function
    Public Function FindByCode(ByVal code As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return _Base.FindByCode(code, caseSensitive)
    End Function
    Public Function KeyFromIndex(ByVal index As Integer) As String
        Return _Base.KeyFromIndex(index)
    End Function
    ''' <summary>
    ''' Each call builds a new array of new wrappers in the order _Base.Items enumerates. Changing
    ''' the array does not change the collection, but changing an Answer through its wrapper does.
    ''' </summary>
    Public Function Items() As Answer()
        Return (From _Item In _Base.Items Select New Answer(_Item)).ToArray()
    End Function
    ''' <summary>
    ''' IndexOf maps onto the base's IndexOfKey, so it takes a key rather than an Answer.
    ''' </summary>
    Public Function IndexOf(ByVal id As String) As Integer
        Return _Base.IndexOfKey(id)
    End Function
    ''' <summary>
    ''' Takes three parallel lists of keys, values and codes, each split by the delimiter, which
    ''' defaults to a tab.
    ''' </summary>
    Public Sub AddDelimitedStrings(ByVal ids As String, ByVal values As String, ByVal codes As String, Optional ByVal delimiter As String = vbTab)
        _Base.AddDelimitedStrings(ids, values, codes, delimiter)
    End Sub
    Public Function ValuesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return _Base.ValuesAsString(delimiter, includeParens)
    End Function
    Public Function CodesAsString(Optional ByVal delimiter As String = vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return _Base.CodesAsString(delimiter, includeParens)
    End Function
    ''' <summary>
    ''' codeIndex is ByRef so the base can hand back an index along with the highest code. Being
    ''' Optional, COM callers may omit it.
    ''' </summary>
    Public Function HighCode(Optional ByRef codeIndex As Integer = 0) As Double
        Return _Base.HighCode(codeIndex)
    End Function
    Public Function LowCode(Optional ByRef codeIndex As Integer = 0) As Double
        Return _Base.LowCode(codeIndex)
    End Function
    Public Function Copy() As Answers
        Return New Answers(_Base.Copy)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Base.Dispose()
    End Sub
End Class
#End Region
