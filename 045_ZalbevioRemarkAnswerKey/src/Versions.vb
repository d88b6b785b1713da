' Models the versions of a test answer key. Each Version is one form of the test, identified by a
' free string or by an Answer choice, and carries its own ordered list of questions. Versions owns
' them, starting with and resetting to a single default version that lists every test question in
' test order. Adding versions fixes the key type: a standard key makes later versions share the
' first version's question list, while an advanced key lets each version order its own questions.
' Questions store correct answers under a version's list position, so Index links a Version to
' that data, and IsValid checks the whole set.
Imports System.Text

''' <summary>
''' One test version: its identity and the questions it presents, in its own order.
''' </summary>
<Serializable()> Public Class Version

    ''' <summary>
    ''' Only Versions sets this, through MakeDefault and AddDefaultVersion, which is why it is
    ''' Protected Friend while IsDefault is read-only; MakeDefault removes the old default before
    ''' flagging a new one.
    ''' </summary>
    Protected Friend _IsDefault As Boolean

#Region " Constructors "

    ''' <summary>
    ''' _ID and _IDObject are kept in step by the two ID setters: setting an Answer copies its
    ''' Choice into _ID, while setting a string drops the Answer so the string wins.
    ''' </summary>
    Private _IDObject As Answer
    Private _ID As String

    ''' <summary>
    ''' Builds a version identified by an answer choice; a null answer raises ArgumentNullException,
    ''' which the catch rethrows unchanged.
    ''' </summary>
    Public Sub New(ID As Answer)
        Try
            If (ID IsNot Nothing) Then
                IDAsObject = ID
            Else
                Throw New ArgumentNullException()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' String-identified version, used by Versions for the default version and for Create, which
    ''' pass a new GUID string; null, empty or whitespace IDs raise ArgumentNullException.
    ''' </summary>
    Protected Friend Sub New(ID As String)
        Try
            If Not String.IsNullOrWhiteSpace(ID) Then
                Me.ID = ID
            Else
                Throw New ArgumentNullException()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Question order of this version. In a standard key the collection replaces this list with the
    ''' first version's list, so several versions can hold the same List instance and a change
    ''' through one is seen by all.
    ''' </summary>
    Public Property Questions As New List(Of Question)

    Public ReadOnly Property IsDefault As Boolean
        Get
            Return _IsDefault
        End Get
    End Property

    Public Property ID As String
        Get
            ' When an Answer is held it takes precedence, so ID reads its Choice at call time
            ' rather than the copy made in _ID.
            If _IDObject IsNot Nothing Then
                Return _IDObject.Choice
            Else
                Return _ID
            End If
        End Get
        Set(value As String)
            ' Whitespace-only strings count as missing, matching the constructor.
            If Not String.IsNullOrWhiteSpace(value) Then
                _ID = value
                _IDObject = Nothing
            Else
                Throw New ArgumentNullException()
            End If
        End Set
    End Property

    Public Property IDAsObject As Answer
        Get
            Return _IDObject
        End Get
        Set(value As Answer)
            ' Mirrors the Answer's current Choice into _ID; later reads of ID still go through the
            ' object while it is set.
            If value IsNot Nothing Then
                _IDObject = value
                _ID = value.Choice
            Else
                Throw New ArgumentNullException()
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Appends the questions at the given positions of AllQuestions to this version, skipping any
    ''' already present, so each question appears once. Example: with five test questions and
    ''' indices {4, 0, 4}, the version gains questions 4 and 0 in that order. Returns True when the
    ''' loop finishes; a null AllQuestions or index array, or a last index at or past
    ''' AllQuestions.Count, returns False.
    ''' </summary>
    Public Function Add(ByVal AllQuestions As Questions, ByVal QuestionIndices() As Integer) As Boolean
        Try
            If AllQuestions IsNot Nothing Then
                ' Only the last index is compared with the count; any failure inside this block,
                ' including an empty array, ends in the catch and returns False, keeping questions
                ' added before the failure.
                If (QuestionIndices IsNot Nothing AndAlso
                    QuestionIndices(QuestionIndices.Count - 1) < AllQuestions.Count) Then
                    For Each QuestionIndex As Integer In QuestionIndices
                        If Not Questions.Contains(AllQuestions.Item(QuestionIndex)) Then
                            Questions.Add(AllQuestions(QuestionIndex))
                        End If
                    Next
                    Return True
                End If
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Text form of Add: splits QuestionIndices on Delimiter and parses each piece as an integer
    ''' before delegating. Example: "2,0,1" with "," adds questions 2, 0 and 1. A null AllQuestions
    ''' returns False; a piece that is not an integer makes Integer.Parse throw, and that exception
    ''' is not caught here.
    ''' </summary>
    Public Function Add(ByVal AllQuestions As Questions, ByVal QuestionIndices As String, ByVal Delimiter As String) As Boolean
        If AllQuestions IsNot Nothing Then
            Return Me.Add(AllQuestions, Array.ConvertAll(Of String, Integer)(QuestionIndices.Split(Delimiter), AddressOf Integer.Parse))
        End If
    End Function

    ''' <summary>
    ''' Finds this version's zero-based position in oAllVersions, the key under which questions
    ''' store their correct answers for it. Version does not override Equals, so the match is by
    ''' reference; -1 comes back for a null collection or when this instance is not in it.
    ''' </summary>
    Public Function Index(ByVal oAllVersions As Versions) As Integer
        Try
            Dim Idx As Integer = -1
            If oAllVersions IsNot Nothing Then
                ' i starts at 0 and counts every version visited before the match.
                Dim i As Integer

                For Each oTest As Version In oAllVersions
                    If oTest.Equals(Me) Then
                        Idx = i
                        Exit For
                    End If
                    i += 1
                Next
            End If
            Return Idx
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Builds one delimited field per graded objective question, in this version's question order,
    ''' holding that question's correct answers for this version. A single answer is written as its
    ''' Choice or its NumericValue depending on Type; several are joined with commas by
    ''' CorrectAnswers.ToString; none leaves an empty field. Any exception yields an empty string.
    ''' </summary>
    Public Function CorrectAnswersToString(ByVal Type As CorrectAnswers.CorrectAnswerType, _
                                           ByVal Delimiter As Char, _
                                           ByVal IsAdvancedKey As Boolean, _
                                           ByVal Versions As Versions) As String
        Try
            Dim sb As New StringBuilder
            If Versions IsNot Nothing Then
                ' Correct answers are keyed by version position; if this version is not in
                ' Versions, TestIdx is -1 and is used as the key as is.
                Dim TestIdx As Integer = Me.Index(Versions)

                For Each oQuestion As Question In Me._Questions
                    If oQuestion.IsGradedObjective Then
                        ' A question with no entry for this version's index counts as having zero
                        ' answers and gets an empty field.
                        Dim i As Integer = If(oQuestion.CorrectAnswers.ContainsKey(TestIdx), oQuestion.CorrectAnswers(TestIdx).Count, 0)
                        Select Case i
                            Case 0
                                sb.Append(Delimiter)
                            Case 1
                                If Type = CorrectAnswers.CorrectAnswerType.Choices Then
                                    sb.Append(oQuestion.CorrectAnswers(TestIdx)(0).Choice & Delimiter)
                                Else
                                    sb.Append(oQuestion.CorrectAnswers(TestIdx)(0).NumericValue & Delimiter)
                                End If
                            Case Is > 1
                                sb.Append(oQuestion.CorrectAnswers.ToString(Type, TestIdx, ","c) & Delimiter)
                        End Select
                    End If
                Next
            End If
            ' TrimEnd removes every trailing delimiter, not only the last, so empty fields at the
            ' end vanish. Example with "|": answers A, none, B, none build "A||B||" and return
            ' "A||B".
            Return sb.ToString.TrimEnd(Delimiter)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Lists, for each question of this version in order, its position in AllQuestions, one-based
    ''' unless IsZeroBased. Example: test questions Q1, Q2, Q3 and version order Q3, Q1, Q2 give
    ''' "3,1,2" with ","; zero-based gives "2,0,1". A null AllQuestions or any exception gives an
    ''' empty string.
    ''' </summary>
    Public Function QuestionOrderToString(ByVal AllQuestions As Questions, _
                                          ByVal Delimiter As Char, _
                                          ByVal IsZeroBased As Boolean) As String
        Try
            Dim result As String = String.Empty
            If AllQuestions IsNot Nothing Then
                Dim sb As New StringBuilder
                Dim position As Integer

                For Each oQuestion As Question In Me._Questions
                    position = AllQuestions.IndexOf(oQuestion)
                    If Not IsZeroBased Then
                        position += 1
                    End If
                    sb.Append(position.ToString & Delimiter)
                Next
                result = sb.ToString.TrimEnd(Delimiter)
            End If
            Return result
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Round-trips QuestionOrderToString through a tab delimiter and parses each field back to an
    ''' integer, so it keeps the same base and order. An empty result, a null AllQuestions or a
    ''' parse failure gives an empty list.
    ''' </summary>
    Public Function QuestionOrderToList(ByVal AllQuestions As Questions, _
                                        ByVal IsZeroBased As Boolean) As List(Of Integer)
        Try
            Dim result As String
            result = Me.QuestionOrderToString(AllQuestions, vbTab, IsZeroBased)
            If Not String.IsNullOrWhiteSpace(result) Then
                Return New List(Of Integer)(Array.ConvertAll(Of String, Integer)(result.Split(vbTab), Function(s) Integer.Parse(s)))
            Else
                Return New List(Of Integer)
            End If
        Catch
            Return New List(Of Integer)
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Ordered collection of test versions that also fixes the key type and keeps per-question version
''' flags and correct answers reset with it; list position matters because correct answers are keyed
''' by it.
''' </summary>
<Serializable()> Public Class Versions
    Inherits List(Of Version)

#Region " Constructor "

    ''' <summary>
    ''' Keeps a reference to the test's question list and seeds the collection with a default
    ''' version holding all of those questions.
    ''' </summary>
    Public Sub New(ByRef AllTestQuestions As Questions)
        Try
            _TestQuestions = AllTestQuestions

            Me.AddDefaultVersion()
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region " Declarations "

    ''' <summary>
    ''' _TestQuestions is the caller's list, so questions added to it later reach the default
    ''' version only when AddDefaultVersion runs again, since AddRange copies the items present at
    ''' that moment.
    ''' </summary>
    Dim _TestQuestions As Questions
    Dim _SourceQuestion As Question
    ''' <summary>
    ''' Starts as None, but the constructor ends in AddDefaultVersion, which sets StandardKey.
    ''' </summary>
    Dim _Type As Key.RQSVersionType = Key.RQSVersionType.None

#End Region

#Region " Properties "

    Public Property SourceQuestion As Question
        Get
            Return _SourceQuestion
        End Get
        Set(value As Question)
            ' A null value is ignored. Otherwise the previous source question loses its
            ' IsVersionIdentifier flag before the new one gets it, so this setter leaves at most
            ' one question flagged.
            If value IsNot Nothing Then
                If _SourceQuestion IsNot Nothing Then
                    _SourceQuestion.IsVersionIdentifier = False
                End If
                _SourceQuestion = value

                If _SourceQuestion IsNot Nothing Then
                    _SourceQuestion.IsVersionIdentifier = True
                Else
                    Me.Clear()
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Type As Key.RQSVersionType
        Get
            Return _Type
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds Count non-default versions with fresh GUID string IDs, all of the requested key type; a
    ''' zero or negative Count adds nothing. A type that conflicts with an already fixed key raises
    ''' the incompatible-versions exception from Add.
    ''' </summary>
    Public Overloads Sub Create(ByVal Count As Integer, ByVal IsAdvancedKey As Boolean)
        Try
            Dim i As Integer

            For i = 1 To Count
                Me.Add(New Version(Guid.NewGuid.ToString), IsAdvancedKey, False)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Resets the key completely: clears every test question's correct answers and version flag,
    ''' forgets the source question and empties the list. AddDefaultVersion then runs on an empty
    ''' list, so it creates a brand-new default version with a new GUID ID and sets the type back to
    ''' StandardKey, overriding the None set just before.
    ''' </summary>
    Public Overloads Sub Clear()
        Try
            If _TestQuestions IsNot Nothing Then
                For Each oQuestion As Question In _TestQuestions
                    oQuestion.CorrectAnswers.Clear()
                    oQuestion.IsVersionIdentifier = False
                Next
            End If
            _SourceQuestion = Nothing
            _Type = Key.RQSVersionType.None
            MyBase.Clear()

            Me.AddDefaultVersion()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds a version and settles the key type from how many versions exist beforehand: the first
    ''' makes a standard key, the second chooses standard or advanced from IsAdvancedVersion, and
    ''' each later one must match or an exception is thrown before anything is added. Null is
    ''' ignored; an ID already present, compared without case, raises DuplicateNameException.
    ''' </summary>
    Public Overloads Sub Add(ByVal Version As Version, _
                             ByVal IsAdvancedVersion As Boolean, _
                             ByVal IsDefault As Boolean)
        Try
            If Version IsNot Nothing Then
                If Not Me.Exists(Version.ID) Then
                    ' Example: after the constructor the list holds only the default version, so
                    ' the first Add lands in Case 1 and its IsAdvancedVersion decides the key type
                    ' for all later additions.
                    Select Case Me.Count
                        Case 0 'create
                            _Type = Key.RQSVersionType.StandardKey
                        Case 1
                            _Type = If(IsAdvancedVersion, Key.RQSVersionType.AdvancedKey, Key.RQSVersionType.StandardKey)
                            If _Type = Key.RQSVersionType.StandardKey Then
                                ' Shares the same List instance rather than a copy; in an advanced
                                ' key the version keeps its own list.
                                Version.Questions = Me.Item(0).Questions
                            End If
                        Case Is > 1
                            If (IsAdvancedVersion AndAlso _Type = Key.RQSVersionType.AdvancedKey) OrElse
                               (Not IsAdvancedVersion AndAlso _Type = Key.RQSVersionType.StandardKey) Then
                                If _Type = Key.RQSVersionType.StandardKey Then
                                    Version.Questions = Me.Item(0).Questions
                                End If
                            Else
                                Throw New Exception(My.Resources.Resources.ExceptionIncompatibleVersions)
                            End If
                    End Select
                    MyBase.Add(Version)
                    ' MakeDefault runs after the add, while the new version's flag is still False,
                    ' so only the old default is removed.
                    If IsDefault Then
                        Me.MakeDefault(Version)
                    End If
                Else
                    Throw New DuplicateNameException(My.Resources.Resources.ExceptionDuplicateVersion)
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Same type, sharing, default and duplicate rules as Add, but the version is placed at
    ''' InsertIndex, shifting the positions, and so the Index values, of the versions after it.
    ''' </summary>
    Public Overloads Sub Insert(ByVal InsertIndex As Integer,
                                ByVal Version As Version,
                                ByVal IsAdvancedVersion As Boolean,
                                ByVal IsDefault As Boolean)
        Try
            If Version IsNot Nothing Then
                With Me
                    If Not .Exists(Version.ID) Then
                        Select Case .Count
                            Case 0 'create
                                _Type = Key.RQSVersionType.StandardKey
                            Case 1
                                _Type = If(IsAdvancedVersion, Key.RQSVersionType.AdvancedKey, Key.RQSVersionType.StandardKey)
                                If _Type = Key.RQSVersionType.StandardKey Then
                                    Version.Questions = .Item(0).Questions
                                End If
                            Case Is > 1
                                If (IsAdvancedVersion AndAlso _Type = Key.RQSVersionType.AdvancedKey) OrElse
                                    (Not IsAdvancedVersion AndAlso _Type = Key.RQSVersionType.StandardKey) Then
                                    If _Type = Key.RQSVersionType.StandardKey Then
                                        Version.Questions = .Item(0).Questions
                                    End If
                                Else
                                    Throw New Exception(My.Resources.Resources.ExceptionIncompatibleVersions)
                                End If
                        End Select
                        MyBase.Insert(InsertIndex, Version)
                        If IsDefault Then
                            Me.MakeDefault(Version)
                        End If
                    Else
                        Throw New DuplicateNameException(My.Resources.Resources.ExceptionDuplicateVersion)
                    End If
                End With
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Convenience form that discards the matching answer.
    ''' </summary>
    Public Overloads Function Exists(ByVal ID As String) As Boolean
        Return Me.Exists(ID, Nothing)
    End Function

    ''' <summary>
    ''' Case-insensitive search by ID; on a match returns True and hands back that version's Answer
    ''' through AnswerID, which is Nothing for string-identified versions. With no match, or a null
    ''' or empty ID, it returns False and leaves AnswerID as passed in.
    ''' </summary>
    Public Overloads Function Exists(ByVal ID As String, ByRef AnswerID As Answer) As Boolean
        Try
            If Not String.IsNullOrEmpty(ID) Then
                For Each oVersion As Version In Me
                    If String.Compare(oVersion.ID, ID, True) = 0 Then
                        Exists = True
                        AnswerID = oVersion.IDAsObject
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Removes the version currently flagged as default, then flags oDefaultVersion, so the new
    ''' default replaces the old one rather than sitting beside it. The loop walks a ToArray
    ''' snapshot because Remove changes the list during iteration.
    ''' </summary>
    Private Sub MakeDefault(ByVal oDefaultVersion As Version)
        Try
            For Each oVersion As Version In Me.ToArray()
                If oVersion.IsDefault Then
                    Me.Remove(oVersion)
                    Exit For
                End If
            Next
            oDefaultVersion._IsDefault = True
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the collection as a single default version listing every test question in test
    ''' order, reusing the existing default version and its ID when there is one, or creating one
    ''' with a fresh GUID ID. Every other version is dropped and the type reset to StandardKey; it
    ''' returns True or rethrows.
    ''' </summary>
    Public Function AddDefaultVersion() As Boolean
        Try
            Dim DefaultVersion As Version = Nothing
            For Each oVersion As Version In Me.ToArray()
                If oVersion.IsDefault Then
                    DefaultVersion = oVersion
                    ' Emptying the list before refilling keeps repeated calls from duplicating
                    ' questions; in a standard key this list may be shared with other versions,
                    ' which are dropped below anyway.
                    DefaultVersion.Questions.Clear()
                    Exit For
                End If
            Next

            If DefaultVersion Is Nothing Then
                DefaultVersion = New Version(Guid.NewGuid.ToString)
            End If

            If _TestQuestions IsNot Nothing Then
                DefaultVersion.Questions.AddRange(_TestQuestions)
            End If
            DefaultVersion._IsDefault = True

            ' The search used a ToArray snapshot and DefaultVersion holds the reference, so
            ' clearing the base list here does not lose it.
            MyBase.Clear()
            MyBase.Add(DefaultVersion)

            _Type = Key.RQSVersionType.StandardKey

            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Checks whether the versions form a usable key, reporting the first problem through Exception
    ''' and returning whether none was found. Exception must come in as Nothing: each later stage
    ''' runs only while it is still Nothing, and the return value tests it. With type None nothing
    ''' is checked; unexpected errors are rethrown rather than reported.
    ''' </summary>
    Public Function IsValid(ByVal oObjectives As Objectives, ByRef Exception As Exception) As Boolean
        Try
            If Me._Type <> Key.RQSVersionType.None Then
#Region " Minimum Graded Questions "
                ' At least two graded objective questions are needed; otherwise only the
                ' too-few-questions error is reported.
                If Me._TestQuestions.Count(Questions.QuestionType.GradedObjective) >= 2 Then
#End Region

#Region " Question Compatibility "
                    Dim i As Integer
                    Dim CompatibleAnswers As Answers

                    ' Each later graded objective question's answers are compared with the first
                    ' one's through Matches(..., False, True); the first mismatch sets the error
                    ' and stops the walk.
                    i = Me._TestQuestions.FindFirst(Questions.QuestionType.GradedObjective)
                    CompatibleAnswers = Me._TestQuestions(i).Answers
                    i = Me._TestQuestions.FindNext(i, Questions.QuestionType.GradedObjective)
                    Do While i >= 0
                        If CompatibleAnswers.Matches(Me._TestQuestions(i).Answers, False, True) Then
                            i = Me._TestQuestions.FindNext(i, Questions.QuestionType.GradedObjective)
                        Else
                            Exception = New Exception(My.Resources.Resources.ExceptionIncompatibleQuestions)
                            Exit Do
                        End If
                    Loop

                    If Exception Is Nothing Then
                        ' IDs must be unique, compared with case here, unlike Exists; an empty ID
                        ' is accepted only on the default version.
                        Dim CheckIDs As New List(Of String)
                        For Each oVersion As Version In Me
                            If Not String.IsNullOrEmpty(oVersion.ID) Then
                                If Not CheckIDs.Contains(oVersion.ID) Then
                                    CheckIDs.Add(oVersion.ID)
                                Else
                                    Exception = New Exception(My.Resources.Resources.ExceptionInvalidVersionID)
                                    Exit For
                                End If
                            ElseIf Not oVersion.IsDefault Then
                                Exception = New Exception(My.Resources.Resources.ExceptionMissingVersionID)
                                Exit For
                            End If
                        Next

                        If Exception Is Nothing Then
                            Select Case _Type
                                Case Key.RQSVersionType.AdvancedKey
                                    ' Advanced key: each version must list as many questions as
                                    ' the test has; the first version that does not is named in
                                    ' the message.
                                    For Each oVersion As Version In Me
                                        If oVersion.Questions.Count <> Me._TestQuestions.Count Then
                                            Exception = New Exception(
                                                String.Format(My.Resources.Resources.ExceptionIncompatibleAdvancedKey,
                                                              RQSCharacters.DoubleQuote,
                                                              oVersion.ID)
                                                )
                                            Exit Select
                                        End If
                                    Next
                                Case Key.RQSVersionType.StandardKey
                                    ' A standard key is accepted only with at most one objective;
                                    ' more objectives give the standard-key-and-objectives error.
                                    If oObjectives.Count <= 1 Then 'standard key & one objective?
                                        Dim FirstIndex As Int32

                                        FirstIndex = Me._TestQuestions.FindFirst(Questions.QuestionType.GradedObjective)
                                        If FirstIndex >= 0 Then
                                            ' Compares every later graded objective question with
                                            ' the first on correct, incorrect and non-response
                                            ' points and then data type; Select Case True takes
                                            ' the first property that differs and Exit Do stops at
                                            ' that question.
                                            Dim CurIndex As Int32 = FirstIndex
                                            Do
                                                CurIndex = Me._TestQuestions.FindNext(CurIndex, Questions.QuestionType.GradedObjective)
                                                If CurIndex >= 0 Then
                                                    With Me._TestQuestions
                                                        Select Case True
                                                            Case .Item(FirstIndex).Points.CorrectResponse <> .Item(CurIndex).Points.CorrectResponse
                                                                Exception = New Exception(
                                                                    String.Format(My.Resources.Resources.ExceptionDisparateCorrectPoints,
                                                                                  RQSCharacters.DoubleQuote & .Item(CurIndex).Name)
                                                                    )
                                                                Exit Do
                                                            Case .Item(FirstIndex).Points.IncorrectResponse <> .Item(CurIndex).Points.IncorrectResponse
                                                                Exception = New Exception(
                                                                    String.Format(My.Resources.Resources.ExceptionDisparateIncorrectPoints,
                                                                                  RQSCharacters.DoubleQuote & .Item(CurIndex).Name)
                                                                    )
                                                                Exit Do
                                                            Case .Item(FirstIndex).Points.NonResponse <> .Item(CurIndex).Points.NonResponse
                                                                Exception = New Exception(
                                                                    String.Format(My.Resources.Resources.ExceptionDisparateNonResponsePoints,
                                                                                  RQSCharacters.DoubleQuote & .Item(CurIndex).Name)
                                                                    )
                                                                Exit Do
                                                            Case .Item(FirstIndex).DataType <> .Item(CurIndex).DataType
                                                                Exception = New Exception(
                                                                    String.Format(My.Resources.Resources.ExceptionDisparateDataType,
                                                                                  RQSCharacters.DoubleQuote & .Item(CurIndex).Name)
                                                                    )
                                                                Exit Do
                                                            Case Else
                                                                Dim HandleMultiples As TriState = TriState.UseDefault
                                                                ' CheckIndex is each version's position, the same
                                                                ' key CorrectAnswersToString uses to read a
                                                                ' question's answers for a version.
                                                                Dim CheckIndex As Int32 = 0
                                                                For Each oVersion As Version In Me
                                                                    If .Item(CurIndex).CorrectAnswers.Count(CheckIndex) > 1 Then
                                                                        If HandleMultiples = TriState.UseDefault Then
                                                                            HandleMultiples = If(.Item(0).IsAnyCorrectAnswerAccepted, TriState.True, TriState.False)
                                                                        ElseIf HandleMultiples <> If(.Item(0).IsAnyCorrectAnswerAccepted, TriState.True, TriState.False) Then
                                                                            Exception = New Exception(
                                                                                String.Format(My.Resources.Resources.ExceptionDisparateHandleMultiplesFlag,
                                                                                              RQSCharacters.DoubleQuote & .Item(CurIndex).Name)
                                                                                )
                                                                            Exit Do
                                                                        End If
                                                                    End If
                                                                    CheckIndex += 1
                                                                Next
                                                        End Select
                                                    End With
                                                End If
                                            Loop Until CurIndex < 0
                                        End If

                                        ' Totals the graded subjective points each version gives,
                                        ' looked up by version ID, and requires all versions to
                                        ' total the same. The -1 sentinel means no baseline yet,
                                        ' so the first version's total becomes it. Example: totals
                                        ' 10, 10 and 8 fail on the third version, whose ID goes
                                        ' into the message.
                                        Dim SubjectivePoints As Double = -1
                                        For Each oVersion As Version In Me
                                            Dim TestIndex As Int32 = -1
                                            Dim Cur As Double = 0
                                            TestIndex = Me._TestQuestions.FindNext(TestIndex, Questions.QuestionType.GradedSubjective)
                                            Do While TestIndex >= 0
                                                Cur += Me._TestQuestions.Item(TestIndex).Points(oVersion.ID)
                                                TestIndex = Me._TestQuestions.FindNext(TestIndex, Questions.QuestionType.GradedSubjective)
                                            Loop
                                            If SubjectivePoints < 0 Then
                                                SubjectivePoints = Cur
                                            Else
                                                If SubjectivePoints <> Cur Then
                                                    Exception = New Exception(
                                                        String.Format(
                                                            My.Resources.Resources.ExceptionDisparateSubjectivePoints,
                                                            RQSCharacters.DoubleQuote,
                                                            oVersion.ID
                                                            )
                                                        )
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    Else
                                        Exception = New Exception(My.Resources.Resources.ExceptionStandardKeyAndObjectives)
                                    End If
                            End Select
                        End If
                    End If
#End Region
                Else
                    Exception = New Exception(My.Resources.Resources.ExceptionTooFewGradedQuestionsForVersions)
                End If
            End If
            Return Exception Is Nothing
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Lists the versions in collection order, either by ID or, with IndexOnly, by the position of
    ''' each version's Answer among the source question's answers, one-based unless IsZeroBased.
    ''' Example: source answers A, B, C, D and versions identified by B then D give "2,4" with ",";
    ''' zero-based gives "1,3". Without a source question, with type None, or on any exception the
    ''' result is empty.
    ''' </summary>
    Public Function ToString(ByVal Delimiter As Char,
                             ByVal IndexOnly As Boolean,
                             ByVal IsZeroBased As Boolean) As String
        Try
            Dim result As String = String.Empty
            If _SourceQuestion IsNot Nothing AndAlso _Type <> Key.RQSVersionType.None Then
                Dim sb As New StringBuilder
                Dim position As Integer

                For Each oVersion As Version In Me
                    If IndexOnly Then
                        position = Me._SourceQuestion.Answers.IndexOf(oVersion.IDAsObject)
                        If Not IsZeroBased Then
                            position += 1
                        End If
                        sb.Append(position.ToString & Delimiter)
                    Else
                        sb.Append(oVersion.ID & Delimiter)
                    End If
                Next
                result = sb.ToString.TrimEnd(Delimiter)
            End If
            Return result
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Splits the tab-delimited ToString output into strings, so positions stay as text; empty when
    ''' ToString returns an empty or whitespace string or anything throws.
    ''' </summary>
    Public Function ToList(ByVal IndexOnly As Boolean, ByVal IsZeroBased As Boolean) As List(Of String)
        Try
            Dim result As String
            result = Me.ToString(vbTab, IndexOnly, IsZeroBased)
            If Not String.IsNullOrWhiteSpace(result) Then
                Return New List(Of String)(result.Split(vbTab))
            Else
                Return New List(Of String)
            End If
        Catch
            Return New List(Of String)
        End Try
    End Function

#End Region

End Class
