Imports Zalbevio.Remark.Questions
Imports Open.Collections
Imports System.Runtime.InteropServices

<ComClass(OfficeQuestions.ClassId, OfficeQuestions.InterfaceId, OfficeQuestions.EventsId)>
Public Class OfficeQuestions

    Public Const ClassId As String = "ac7ff913-38f3-4e32-8565-a84684aa7fca"
    Public Const InterfaceId As String = "8f2f7249-57ed-4efe-89bf-bd3694b8d77f"
    Public Const EventsId As String = "cdfceb64-f31c-475f-aa9f-1ed34fb1b007"

    Private _Base As Questions

    ''' <summary>
    ''' A convient wrapper for the Native-code Questions collection. This wrapper uses no "Open" types and is entirely composed of COM-friendly types and values.
    ''' </summary>
    Public Sub New()
        Me.New(New Questions())
    End Sub

    ''' <summary>
    ''' Wraps the resulting OfficeQuestions wrapper around an existing collection.
    ''' </summary>
    ''' <param name="questions">The existing collection to wrap.</param>
    Public Sub New(ByVal questions As Questions)
        ' Wraps the given collection itself, so changes made here show up in it, and Free
        ' disposes it.
        Me._Base = questions
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Base As Questions
        Get
            Return _Base
        End Get
    End Property

    Public ReadOnly Property WasFreed As Boolean
        Get
            ' True only after Free. From then on Field returns Nothing and members that use
            ' the collection throw NullReferenceException.
            Return _Base Is Nothing
        End Get
    End Property

    Public ReadOnly Property Field As OfficeField
        Get
            If _Base Is Nothing OrElse _Base.Field Is Nothing Then Return Nothing
            Return New OfficeField(_Base.Field)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the value of an item in the collection given an identifier or 1-based index.
    ''' </summary>
    Public Property Item(ByVal id As Object) As OfficeQuestion
        Get
            ' A numeric id becomes a 0-based position, so 1 reads the first question; any
            ' other id is passed on unchanged as a key. Each read returns a new OfficeQuestion
            ' wrapper, so compare questions by Base, not by wrapper identity.
            If IsIdNumeric(id) Then id -= 1 'handle converting 1-based index to 0-base index
            Return New OfficeQuestion(_Base(id))
        End Get
        Set(value As OfficeQuestion)
            If IsIdNumeric(id) Then id -= 1 'handle converting 1-based index to 0-base index
            ' Only the wrapped question is stored, not the OfficeQuestion wrapper. A Nothing
            ' value throws NullReferenceException.
            _Base(id) = value.Base
        End Set
    End Property

    ''' <summary>
    ''' Returns a count of the number of questions.
    ''' </summary>
    Public ReadOnly Property Count As Integer
        Get
            Return CType(_Base, OrderedDictionary(Of String, Question)).Count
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

    ''' <summary>
    ''' Return the first question
    ''' </summary>
    Public ReadOnly Property First As OfficeQuestion
        Get
            Return New OfficeQuestion(_Base.First)
        End Get
    End Property

    Public ReadOnly Property Last As OfficeQuestion
        Get
            Return New OfficeQuestion(_Base.Last)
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
    ''' Frees - deletes the collection of questions.
    ''' </summary>
    Public Sub Free()
        ' The guard makes a second Free do nothing instead of disposing twice.
        If _Base IsNot Nothing Then
            _Base.Dispose()
            _Base = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Inserts a question before the specified 1-based index
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, question As OfficeQuestion)
        ' An index of 1 places the question at the front.
        index -= 1 'convert to 0-based index
        _Base.Insert(index, question.Base)
    End Sub


    ''' <summary>
    ''' Adds a Question to the collection.
    ''' </summary>
    ''' <param name="question">The question to add</param>
    ''' <param name="beforeKey">The optional insertion index before which to insert it. If Nothing, the value  is appended. Can be numeric (1-based)</param>
    ''' <param name="afterKey">The optional insertion index after which to insert it. If Nothing, the value  is appended. Can be numeric (1-based)</param>
    Public Sub Add(ByVal question As OfficeQuestion, Optional ByVal beforeKey As Object = Nothing, Optional ByVal afterKey As Object = Nothing)

        ' Each key is shifted only when it is numeric, so 1 means the first question; string
        ' keys are passed on unchanged.
        If beforeKey IsNot Nothing AndAlso IsNumeric(beforeKey) Then beforeKey -= 1
        If afterKey IsNot Nothing AndAlso IsNumeric(afterKey) Then afterKey -= 1

        ' This check must run before the question is added, because after adding, its key
        ' always exists. The replacement key is written to the caller's question, so read
        ' question.Key afterwards to learn the key actually used.
        If String.IsNullOrWhiteSpace(question.Key) OrElse Exists(question.Key) Then question.Key = Guid.NewGuid.ToString() 'ensure it has a unique key

        _Base.Add(question.Base, beforeKey, afterKey)

    End Sub

    '''<summary>
    '''Removes a Question from the collection
    '''</summary>
    ''' <param name="id">The Question ID to delete.</param>
    Public Sub Remove(ByVal id As Object)
        ' Uses the same conversion as Item, so 1 removes the first question.
        If IsIdNumeric(id) Then id -= 1 'handle converting 1-based index to 0-base index
        _Base.Remove(id)
    End Sub

    ''' <summary>
    ''' Removes all items from the collection
    ''' </summary>        
    Public Sub RemoveAll()
        _Base.Clear()
    End Sub


    ''' <summary>
    ''' Determines if a Question is in the collection; pass in either the 1-based index or ID of the Question
    ''' </summary>
    Public Function Exists(ByVal id As Object) As Boolean
        If IsIdNumeric(id) Then id -= 1 'handle converting 1-based index to 0-base index
        Return _Base.Exists(id)
    End Function

    ''' <summary>
    ''' Given a numeric index, return the Key by which that index can be accesed.
    ''' </summary>
    Public Function KeyFromIndex(ByVal index As Integer) As String
        ' Position 1 returns the key of the first question.
        index -= 1 'convert to 0-based index
        Return _Base.KeyFromIndex(index)
    End Function

    ''' <summary>
    ''' Returns all the values as an array
    ''' </summary>
    Public Function Items() As OfficeQuestion()
        Dim _values As List(Of Question) = _Base.Values
        ' The array is built once, so questions added or removed later do not appear in it.
        Return _values.Select(Function(_Item) New OfficeQuestion(_Item)).ToArray 'values are read only; they are updated by accessing via "item()" property.
    End Function

    Public ReadOnly Property Keys As ArrayList
        Get
            ' The keys are copied at call time, so later changes to the collection do not show
            ' in the returned list.
            Return New ArrayList(CType(_Base, OrderedDictionary(Of String, Question)).Keys)
        End Get
    End Property

    ''' <summary>
    ''' Returns 1-based index of the Question given its ID
    ''' </summary>
    Public Function IndexOf(ByVal id As String) As Integer
        ' The collection's 0-based result is shifted by one, so the first question gives 1.
        Return _Base.IndexOf(id) + 1 'convert to 1-based index
    End Function

    Public Function IndexOfValue(ByVal value As OfficeQuestion) As Integer
        ' Matches on the wrapped question, not on the wrapper. Not found gives 0, because
        ' List.IndexOf returns -1.
        Return _Base.Values.IndexOf(value.Base) + 1 'convert index to 1-based index
    End Function

    Public Function Update() As Boolean
        Return _Base.Update()
    End Function

End Class
