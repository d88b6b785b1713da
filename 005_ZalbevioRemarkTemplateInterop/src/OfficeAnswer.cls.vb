' Exposes an Answers collection from Zalbevio.Remark.Template to COM clients by holding it in a
' private field and forwarding calls to it. Positions cross the boundary 1-based: numeric ids,
' indexes and before/after keys are lowered by one on the way in, and returned indexes are raised
' by one on the way out. Answers and the question are wrapped in fresh OfficeAnswer and
' OfficeQuestion instances on each read, and unwrapped through their Base property on each write.
' Free disposes the wrapped collection and ends the object's usable life.
Imports System.Runtime.InteropServices
Imports Zalbevio.Remark.Template

<ComClass(OfficeAnswers.ClassId, OfficeAnswers.InterfaceId, OfficeAnswers.EventsId)>
Public Class OfficeAnswers

    'These  GUIDs provide the COM identity for this class
    'and its COM interfaces. If you change them, existing
    'clients will no longer be able to access the class.
    Public Const ClassId As String = "151e3c13-5930-417b-8f23-87cfdb6d41bf"
    Public Const InterfaceId As String = "31a74fdd-b103-410c-8fd7-4a48eb74ba14"
    Public Const EventsId As String = "651eb049-afdc-4f94-bb06-604434c2c734"

    ''' <summary>
    ''' The wrapped collection. It is Nothing only after Free, which WasFreed reports. Members other
    ''' than Question, Base, WasFreed and Free read it without a null check, so they must not be
    ''' called after Free.
    ''' </summary>
    Private _Base As Answers

    Public Sub New()
        Me.New(New Answers)
    End Sub

    ''' <summary>
    ''' Keeps the given reference rather than copying it, so changes made through this wrapper are
    ''' seen by every other holder of the same Answers.
    ''' </summary>
    Public Sub New(ByVal answers As Answers)
        _Base = answers
    End Sub

    ''' <summary>
    ''' Hidden from COM; .NET code such as Item's setter, Add and AddRange uses it to reach the
    ''' wrapped object.
    ''' </summary>
    <ComVisible(False)>
    Public ReadOnly Property Base As Answers
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property WasFreed As Boolean
        Get
            Return _Base Is Nothing
        End Get
    End Property

    Public ReadOnly Property Question As OfficeQuestion
        Get
            ' The null-conditional read makes this return Nothing both after Free and when there
            ' is no question, and each other call returns a new wrapper.
            If _Base?.Question Is Nothing Then Return Nothing
            Return New OfficeQuestion(_Base.Question)
        End Get
    End Property

    ''' <summary>
    ''' A numeric id is treated as a 1-based position, so Item(3) reads _Base(2); other ids pass
    ''' through unchanged. Each Get builds a new wrapper, and Set stores only value.Base.
    ''' </summary>
    Public Property Item(ByVal id As Object) As OfficeAnswer
        Get
            If IsIdNumeric(id) Then id -= 1
            Return New OfficeAnswer(_Base(id))
        End Get
        Set(ByVal value As OfficeAnswer)
            If IsIdNumeric(id) Then id -= 1
            _Base(id) = value.Base
        End Set
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _Base.Count
        End Get
    End Property

    Public ReadOnly Property DataType As OfficeTemplate.rooDataType
        Get
            Return _Base.DataType
        End Get
    End Property

    Public ReadOnly Property HasAny As Boolean
        Get
            Return _Base.Any
        End Get
    End Property

    Public ReadOnly Property HasMultiple As Boolean
        Get
            Return _Base.HasMultiple
        End Get
    End Property

    Public ReadOnly Property First As OfficeAnswer
        Get
            Return New OfficeAnswer(_Base.First)
        End Get
    End Property

    Public ReadOnly Property Last As OfficeAnswer
        Get
            Return New OfficeAnswer(_Base.Last)
        End Get
    End Property

    Public ReadOnly Property FirstKey As String
        Get
            Return _Base.FirstKey
        End Get
    End Property

    Public ReadOnly Property LastKey As String
        Get
            Return _Base.LastKey
        End Get
    End Property

    ''' <summary>
    ''' The ArrayList constructor copies the keys, so the returned list is a snapshot that later Add
    ''' or Remove calls do not change.
    ''' </summary>
    Public ReadOnly Property Keys As ArrayList
        Get
            Return New ArrayList(_Base.Keys)
        End Get
    End Property

    ''' <summary>
    ''' CChar keeps only the first character of delimiter, so a multi-character delimiter is cut
    ''' down to one.
    ''' </summary>
    Public Sub AddDelimitedString(ByVal values As String, Optional ByVal delimiter As String = Constants.vbTab)
        _Base.AddDelimitedStrings(values, CChar(delimiter))
    End Sub

    Public Sub AddDelimitedStrings(ByVal values As String, ByVal codes As String, Optional ByVal delimiter As String = Constants.vbTab)
        ' Without codes this falls back to the single-character overload; with codes the whole
        ' delimiter string is passed along.
        If String.IsNullOrEmpty(codes) Then _Base.AddDelimitedStrings(values, CChar(delimiter)) : Return
        _Base.AddDelimitedStrings(values, codes, delimiter)
    End Sub

    Public Sub AddValuesArray(ByRef valuesArr() As String)
        _Base.Add(valuesArr)
    End Sub
    Public Sub AddArray(ByRef valuesArr() As String, ByRef codesArr() As String)
        _Base.Add(valuesArr, codesArr)
    End Sub

    ''' <summary>
    ''' Numeric beforeKey and afterKey values are taken as 1-based positions and lowered by one;
    ''' other keys pass as given. A blank key, or one that Exists already finds, is replaced on the
    ''' passed-in answer itself with a new GUID string before insertion, so the caller's object is
    ''' changed.
    ''' </summary>
    Public Sub Add(ByVal answer As OfficeAnswer, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then beforeKey -= 1
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then afterKey -= 1
        If String.IsNullOrWhiteSpace(answer.Key) OrElse Exists(answer.Key) Then answer.Key = Guid.NewGuid.ToString
        _Base.Add(answer.Base, beforeKey, afterKey)
    End Sub

    Public Sub AddRange(ByVal answers As OfficeAnswers)
        ' Unwraps each answer of the other collection through its Base and hands the resulting
        ' list to the wrapped AddRange.
        _Base.AddRange(answers.Items.Select(Function(_Item) _Item.Base).ToList)
    End Sub

    Public Sub Remove(ByVal id As Object)
        If IsIdNumeric(id) Then id -= 1
        _Base.Remove(id)
    End Sub

    Public Sub RemoveAll()
        _Base.Clear()
    End Sub

    Public Function Exists(ByVal id As Object) As Boolean
        If IsIdNumeric(id) Then id -= 1
        Return _Base.Exists(id)
    End Function

    Public Function FindByValue(ByVal value As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return _Base.FindByValue(value, caseSensitive)
    End Function

    Public Function FindByCode(ByVal code As String, Optional ByVal caseSensitive As Boolean = True) As String
        Return _Base.FindByCode(code, caseSensitive)
    End Function

    Public Function FindByNumber(ByVal value As Double) As String
        Return _Base.FindByNumber(value)
    End Function

    ''' <summary>
    ''' index is 1-based: KeyFromIndex(1) asks the wrapped collection for index 0.
    ''' </summary>
    Public Function KeyFromIndex(ByVal index As Integer) As String
        index -= 1
        Return _Base.KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' Builds new wrappers on each call, so two calls never return the same OfficeAnswer objects;
    ''' use IndexOfValue or Base to compare them.
    ''' </summary>
    Public Function Items() As OfficeAnswer()
        Return _Base.Values.Select(Function(_Item) New OfficeAnswer(_Item)).ToArray
    End Function

    Public Function IndexOf(ByVal id As String) As Integer
        ' Converts the wrapped index to 1-based, so 0 becomes 1.
        Return _Base.IndexOf(id) + 1
    End Function

    Public Function IndexOfValue(ByVal value As OfficeAnswer) As Integer
        ' Searches by value.Base rather than by the wrapper, so a wrapper around the same answer
        ' is found even if it came from a different call.
        Return _Base.Values.IndexOf(value.Base) + 1
    End Function

    Public Function IDsAsString(Optional ByVal delimiter As String = Constants.vbTab) As String
        Return _Base.KeysAsString(delimiter)
    End Function

    Public Function ValuesAsString(Optional ByVal delimiter As String = Constants.vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return _Base.ValuesAsString(delimiter, includeParens)
    End Function

    Public Function CodesAsString(Optional ByVal delimiter As String = Constants.vbTab, Optional ByVal includeParens As Boolean = False) As String
        Return _Base.CodesAsString(delimiter, includeParens)
    End Function

    Public Function IDsAsArray() As String()
        Return _Base.Keys.ToArray
    End Function

    Public Function ValuesAsArray() As String()
        Return _Base.ValuesAsArray.ToArray
    End Function

    Public Function CodesAsArray() As String()
        Return _Base.CodesAsArray.ToArray
    End Function

    Public Function Copy(Optional ByVal keepKeys As Boolean = True, Optional ByVal distinct As Boolean = False) As OfficeAnswers
        Return New OfficeAnswers(_Base.Copy(keepKeys, distinct))
    End Function

    Public Sub Free()
        ' Disposes and clears the field together; a second call does nothing because of the
        ' Nothing check.
        If _Base IsNot Nothing Then _Base.Dispose() : _Base = Nothing
    End Sub

    ''' <summary>
    ''' Adds one to the wrapped result, then raises the ByRef codeIndex by one after the call. If
    ''' the wrapped call returns 4 and leaves codeIndex at 2, the caller gets 5 and codeIndex 3.
    ''' LowCode, HighValue and LowValue follow the same pattern.
    ''' </summary>
    Public Function HighCode(Optional ByRef codeIndex As Integer = 0) As Double
        HighCode = _Base.HighCode(codeIndex) + 1
        codeIndex += 1
    End Function
    Public Function LowCode(Optional ByRef codeIndex As Integer = 0) As Double
        LowCode = _Base.LowCode(codeIndex) + 1
        codeIndex += 1
    End Function

    Public Function HighValue(Optional ByRef valueIndex As Integer = 0) As Double
        HighValue = _Base.HighValue(valueIndex) + 1
        valueIndex += 1
    End Function

    Public Function LowValue(Optional ByRef valueIndex As Integer = 0) As Double
        LowValue = _Base.LowValue(valueIndex) + 1
        valueIndex += 1
    End Function

End Class
