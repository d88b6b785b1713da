''' <summary>
''' Points scored for one question's responses. The owning question is not stored here; it is asked
''' for through GetParent on every read.
''' </summary>
Public Class QuestionPoints

    ''' <summary>
    ''' CorrectResponse starts at 1; NoResponse, IncorrectResponse and the stored subjective maximum
    ''' start at 0.
    ''' </summary>
    Public Sub New()

        Me.CorrectResponse = 1

    End Sub

    Public ReadOnly Property Question() As Question
        Get

            ' Inside this getter, Question names the getter's own return value, so a handler fills
            ' it through the ByRef argument. With no handler attached the property returns
            ' Nothing.
            RaiseEvent GetParent(Question)

            Return Question
        End Get
    End Property

    Public Property NoResponse() As Double

    Public Property CorrectResponse() As Double
    Public Property IncorrectResponse() As Double

    Public Property SubjectiveMaximum() As Double
        Get

            Dim q As Question = Me.Question

            ' For a rubric-graded question the stored value is ignored and the highest answer Code
            ' is returned instead, e.g. codes 2, 5 and 3 give 5. With no answers the result is 0.
            If q IsNot Nothing AndAlso q.IsGradedRubric Then

                'Rubric graded questions calculate SubjectiveMaximum dynamically from their answers:

                Dim answers As Answers = Nothing
                Dim maximum As Double

                ' A failure in GetAllAnswers is swallowed, and the question's own Answers are used
                ' instead.
                Try

                    answers = q.GetAllAnswers

                Catch

                End Try

                Dim fetched As Answers = answers
                If answers Is Nothing OrElse answers.Count = 0 Then answers = q.Answers

                If answers IsNot Nothing AndAlso answers.Any Then

                    maximum = answers.Values.Max(Function(_Answer) _Answer.Code)

                End If

                If fetched IsNot Nothing Then DirectCast(fetched, Open.Disposable.DisposableBase).Dispose()

                Return maximum

            End If

            Return _SubjectiveMaximum
        End Get
        Set(ByVal Value As Double)
            _SubjectiveMaximum = Value
        End Set
    End Property
    Dim _SubjectiveMaximum As Double

    Friend Delegate Sub GetParentEventHandler(ByRef parent As Question)
    Friend Event GetParent As GetParentEventHandler
    '-------------------------------------------------------
    'Added to support the delete section / copy section code when necessary. QuestionPoints
    'is serialized at the low level field value, not through a property, so we have to
    'explicitly add this support for it:
    Public Function Copy() As QuestionPoints
        Dim q As QuestionPoints = New QuestionPoints

        q.CorrectResponse = Me.CorrectResponse
        q.IncorrectResponse = Me.IncorrectResponse
        q.NoResponse = Me.NoResponse
        ' This goes through the getter, so for a rubric question the copy stores the computed
        ' maximum. The copy has no GetParent handler, so its Question is Nothing until one is
        ' attached.
        q.SubjectiveMaximum = Me.SubjectiveMaximum

        Return q
    End Function


End Class
Public Class TimingMarks
    Inherits List(Of TimingMark)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Whether an integer index lies within 0 to Count - 1. Indexing the collection itself returns
    ''' the mark at that position.
    ''' </summary>
    Public Overloads ReadOnly Property Exists(index As Integer) As Boolean
        Get
            Return (index >= 0 AndAlso index < Count)
        End Get
    End Property

    Public Overloads ReadOnly Property Exists(match As Predicate(Of TimingMark)) As Boolean
        Get
            Return MyBase.Exists(match)
        End Get
    End Property

    Public Function AsString() As String
        Return AsString(vbTab, ",")
    End Function

    Public Function AsString(ByVal markDelimiter As String) As String
        Return AsString(markDelimiter, ",")
    End Function

    ''' <summary>
    ''' Each mark is written as Left,Top,Width,Height, and the marks are joined by markDelimiter.
    ''' For example, Left 10, Top 20, Width 5 and Height 8 give "10,20,5,8". Any exception while
    ''' building the text gives String.Empty.
    ''' </summary>
    Public Function AsString(ByVal markDelimiter As String, ByVal propertyDelimiter As String) As String
        If (markDelimiter Is Nothing) Then Throw New ArgumentNullException("markDelimiter")

        Try
            Dim result = New System.Text.StringBuilder
            For Each mark As TimingMark In Me
                result.Append(CStr(mark.Left) + propertyDelimiter + CStr(mark.Top) + propertyDelimiter + CStr(mark.Width) + propertyDelimiter + CStr(mark.Height) + markDelimiter)
            Next

            Dim returnString As String = result.ToString
            ' Removes the delimiter left after the last mark. An empty list gives an empty string.
            If (returnString.Length > 0) Then returnString = returnString.Substring(0, returnString.Length - markDelimiter.Length)
            Return returnString

        Catch
            Return String.Empty
        End Try
    End Function

    Public Overloads Sub Add(ByVal marks As String)
        Add(marks, vbTab, ",")
    End Sub

    Public Overloads Sub Add(ByVal marks As String, ByVal markDelimiter As String)
        Add(marks, markDelimiter, ",")
    End Sub

    ''' <summary>
    ''' Fields are read in the order Left,Top,Width,Height. A piece that does not split into exactly
    ''' four fields is skipped. Val gives 0 for text with no leading number, and CShort throws on
    ''' values outside the Short range.
    ''' </summary>
    Public Overloads Sub Add(ByVal marks As String, ByVal markDelimiter As String, ByVal propertyDelimiter As String)

        Dim markArray() As String = Split(marks, markDelimiter)

        For Each markItem As String In markArray
            Dim current = Split(markItem, propertyDelimiter)
            If UBound(current) = 3 Then
                Me.Add(New TimingMark() With
                        {.Left = CShort(Val(current(0))),
                        .Top = CShort(Val(current(1))), .Width = CShort(Val(current(2))),
                        .Height = CShort(Val(current(3)))})
            End If
        Next
    End Sub
End Class
Public Class TimingMark

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Takes edges rather than a size, e.g. top 100 and bottom 130 give Height 30. A negative size
    ''' results when bottom is above top.
    ''' </summary>
    Public Sub New(ByVal top As Short, ByVal left As Short, ByVal bottom As Short, ByVal right As Short)
        _Top = top
        _Left = left
        _Height = bottom - top
        _Width = right - left
    End Sub

    Public Property Left() As Short
        Get
            Return _Left
        End Get
        Set(ByVal Value As Short)
            _Left = Value
        End Set
    End Property
    Private _Left As Short
    Public Property Width() As Short
        Get
            Return _Width
        End Get
        Set(ByVal Value As Short)
            _Width = Value
        End Set
    End Property
    Private _Width As Short
    Public Property Top() As Short
        Get
            Return _Top
        End Get
        Set(ByVal Value As Short)
            _Top = Value
        End Set
    End Property
    Private _Top As Short
    Public Property Height() As Short
        Get
            Return _Height
        End Get
        Set(ByVal Value As Short)
            _Height = Value
        End Set
    End Property
    Private _Height As Short

    '----------------------------------------------------------------------------------
    Public ReadOnly Property Right() As Short
        Get
            ' Derived from Left and Width, e.g. Left 10 and Width 5 give 15. Sums past 32767 do
            ' not fit in Short.
            Return _Left + _Width
        End Get
    End Property
    Public ReadOnly Property Bottom() As Short
        Get
            Return _Top + _Height
        End Get
    End Property

    '-------------------------------------------------------
    Public Function Copy() As TimingMark
        Dim q As TimingMark = New TimingMark

        q.Height = Me.Height
        q.Left = Me.Left
        q.Top = Me.Top
        q.Width = Me.Width

        Return q
    End Function


End Class
