Option Explicit On

Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml
Imports Ionic.Zip
Imports Zalbevio.Remark.Security

''' <summary>
''' An answer key (analysis definition): the questions (Items), the test versions that list them
''' in exam order, the analysis groups (the first is the overall group, the others learning
''' objectives), grade scales, scaled scores, report headers and properties. A key file is XML;
''' saved encrypted, the XML is encrypted through TDes and stored zipped. A legacy key file is
''' handed to the LoadLegacyKey handler.
''' </summary>
Public Class Key
    Implements IDisposable

    ''' <summary>
    ''' Name of the single zip entry that SaveFile writes and OpenFile reads back; both sides must
    ''' use the same name, or an encrypted key saved earlier cannot be found when it is opened.
    ''' </summary>
    Private Const KeyEntryName As String = "Key.xml"
    ''' <summary>
    ''' Clear, Genericize and SaveFile stamp this value onto FileVersion, while LoadKey replaces
    ''' FileVersion with whatever the file stored, so a key that has been opened keeps its stored
    ''' version until it is saved again.
    ''' </summary>
    Private Const CurrentFileVersion As String = "11.6.0.0"

    ''' <summary>
    ''' OpenFile raises this for a legacy file, passing the path and this key, and the handler fills
    ''' in the key; OpenFile returns False without raising it when no handler is attached.
    ''' </summary>
    Public Event LoadLegacyKey(keyFile As String, key As Key)

    ''' <summary>
    ''' The report properties of the key; Copy, Clear, WriteKey and LoadKey all handle this
    ''' collection.
    ''' </summary>
    Private ReadOnly _Properties As New Properties
    Private ReadOnly _Headers As New Elements
    ''' <summary>
    ''' Declared WithEvents so that the collection can ask for its owning key through GetKey. It is
    ''' separate from _Items: the score methods read it after switching its VersionID, and Clear and
    ''' Dispose do not touch it.
    ''' </summary>
    Private WithEvents _Questions As New Questions
    ''' <summary>
    ''' Declared WithEvents so that deleting a question cascades through Items_Deleted to every
    ''' version.
    ''' </summary>
    Private WithEvents _Items As New Items
    ''' <summary>
    ''' Not WithEvents; versions are only cleaned up when a question is deleted, and nothing listens
    ''' to the versions collection itself.
    ''' </summary>
    Private ReadOnly _Versions As New Versions
    ''' <summary>
    ''' Declared WithEvents so that deleting a group removes it from each question through
    ''' Groups_Deleted.
    ''' </summary>
    Private WithEvents _Groups As New Groups
    Private WithEvents _GradeScales As New GradeScales
    Private WithEvents _ScaledScores As New ScaledScores
    ''' <summary>
    ''' Created lazily by KeyTDes on first use, so a key that is never opened or saved encrypted
    ''' never builds one.
    ''' </summary>
    Private _TDes As TDes

#Region "Properties"
    Public ReadOnly Property Properties As Properties
        Get
            Return _Properties
        End Get
    End Property
    Public ReadOnly Property Headers As Elements
        Get
            Return _Headers
        End Get
    End Property
    Public ReadOnly Property Questions As Questions
        Get
            Return _Questions
        End Get
    End Property
    Public ReadOnly Property Items As Items
        Get
            Return _Items
        End Get
    End Property
    Public ReadOnly Property Versions As Versions
        Get
            Return _Versions
        End Get
    End Property
    Public ReadOnly Property Groups As Groups
        Get
            Return _Groups
        End Get
    End Property
    Public ReadOnly Property GradeScales As GradeScales
        Get
            Return _GradeScales
        End Get
    End Property
    Public ReadOnly Property ScaledScores As ScaledScores
        Get
            Return _ScaledScores
        End Get
    End Property
    ''' <summary>
    ''' Defaults match the state that Clear restores, so a new Key and a cleared Key are alike.
    ''' </summary>
    Public Property FileVersion As String = CurrentFileVersion
    Public Property Name As String = String.Empty
    Public Property Template As String = String.Empty
    Public Property Description As String = String.Empty
    Public Property Notes As String = String.Empty
    Public Property NumPages As Integer = 1
    Public Property ReportType As RQSReportType = RQSReportType.Grade

    ''' <summary>
    ''' Calls Validate with throwException False, so this returns False instead of throwing, and it
    ''' discards the IDs of whatever was found invalid.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            Return Validate(False, Nothing, Nothing, Nothing)
        End Get
    End Property

    ''' <summary>
    ''' True as soon as the header collection holds any entry; an empty collection means the report
    ''' uses no custom header.
    ''' </summary>
    Public ReadOnly Property HasCustomHeader As Boolean
        Get
            Return _Headers.HasAny
        End Get
    End Property

    ' The TDes that encrypts and decrypts key files; it opens only through the licence library.
    Private ReadOnly Property KeyTDes As TDes
        Get
            ' Built once and reused for both OpenFile and SaveFile, so decryption uses the same
            ' TDes instance that this key encrypts with.
            If _TDes Is Nothing Then _TDes = New TDes("YOUR_TDES_AUTHORIZATION_KEY")
            Return _TDes
        End Get
    End Property
#End Region

#Region "Collection events"
    ''' <summary>
    ''' The questions collection raises GetKey to ask for the key it belongs to, and this handler
    ''' answers by assigning Me to the ByRef argument.
    ''' </summary>
    Private Sub Questions_GetKey(ByRef key As Key) Handles _Questions.GetKey
        key = Me
    End Sub

    ' A deleted question leaves every version; a deleted group leaves every question; a deleted
    ' grade scale or scaled score is no longer referenced by any group.
    Private Sub Items_Deleted(id As String) Handles _Items.Deleted
        For Each version In _Versions.Items()
            If version.Exists(id) Then version.Remove(id)
        Next
        ' The identifier question is stored on the versions collection apart from any single
        ' version, so it is emptied separately here; ValidateVersions then reports a missing
        ' identifier question.
        If _Versions.IdentifierQuestionID = id Then _Versions.IdentifierQuestionID = String.Empty
    End Sub
    Private Sub Groups_Deleted(id As String) Handles _Groups.Deleted
        For Each question In _Items.Items()
            ' The Exists test makes sure Remove is only called on questions that are actually in
            ' the deleted group.
            If question.Groups.Exists(id) Then question.Groups.Remove(id)
        Next
    End Sub
    Private Sub GradeScales_Deleted(id As String) Handles _GradeScales.Deleted
        For Each group In _Groups.Items()
            ' Grade scales are referenced only through a group's GradeScaleID, so emptying the ID
            ' is the whole cascade.
            If group.GradeScaleID = id Then group.GradeScaleID = String.Empty
        Next
    End Sub
    Private Sub ScaledScores_Deleted(id As String) Handles _ScaledScores.Deleted
        For Each group In _Groups.Items()
            If group.ScaledScoreID = id Then group.ScaledScoreID = String.Empty
        Next
    End Sub
#End Region

#Region "Edit"
    ''' <summary>
    ''' OpenFile calls this between parsing the file and LoadKey, so that loaded data never merges
    ''' with the previous contents.
    ''' </summary>
    Public Sub Clear()
        _Properties.Clear()
        _Headers.Clear()
        _Items.Clear()
        _Versions.Clear()
        ' The identifier question ID lives on the versions collection outside its entries, so it
        ' is reset on its own line next to the entries.
        _Versions.IdentifierQuestionID = String.Empty
        _Groups.Clear()
        _GradeScales.Clear()
        _ScaledScores.Clear()
        FileVersion = CurrentFileVersion
        Name = String.Empty
        Template = String.Empty
        Description = String.Empty
        Notes = String.Empty
        NumPages = 1
        ReportType = RQSReportType.Grade
    End Sub

    Public Function Copy() As Key
        ' The scalar settings are copied in the initializer; the collections follow below with the
        ' same IDs, so every cross-reference still resolves inside the copy.
        Dim result As New Key With {.FileVersion = FileVersion, .Name = Name, .Template = Template, .Description = Description, .Notes = Notes, .NumPages = NumPages, .ReportType = ReportType}
        ' Properties and headers are copied as parallel key and item arrays, and only when there
        ' is anything to copy.
        If _Properties.HasAny Then result.Properties.AddArray(_Properties.Keys, _Properties.Items)
        If _Headers.HasAny Then result.Headers.AddArray(_Headers.Keys, _Headers.Items)
        ' Entries are copied in the order grade scales, scaled scores, groups, questions,
        ' versions, so whatever an entry refers to by ID is already present when the entry is
        ' added; each entry is duplicated through its own Copy.
        For Each id In _GradeScales.Keys
            result.GradeScales.Add(id, _GradeScales(id).Copy, Nothing, Nothing)
        Next
        For Each id In _ScaledScores.Keys
            result.ScaledScores.Add(id, _ScaledScores(id).Copy, Nothing, Nothing)
        Next
        For Each id In _Groups.Keys
            result.Groups.Add(id, _Groups(id).Copy, Nothing, Nothing)
        Next
        For Each id In _Items.Keys
            result.Items.Add(id, _Items(id).Copy, Nothing, Nothing)
        Next
        For Each id In _Versions.Keys
            result.Versions.Add(id, _Versions(id).Copy, Nothing, Nothing)
        Next
        ' The identifier question ID is not one of the version entries, so it is carried over on
        ' its own after the versions.
        result.Versions.IdentifierQuestionID = _Versions.IdentifierQuestionID
        Return result
    End Function

    Public Sub RemoveUnused()
        ' The [Shared] helpers do the work in the order questions, groups, grade scales, scaled
        ' scores, each one given this key.
        RemoveUnusedQuestions()
        RemoveUnusedGroups()
        RemoveUnusedGradeScales()
        RemoveUnusedScaledScores()
    End Sub
    Public Sub RemoveUnusedQuestions()
        [Shared].DeleteUnusedQuestions(Me)
    End Sub
    Public Sub RemoveUnusedGroups()
        [Shared].DeleteUnusedGroups(Me)
    End Sub
    Public Sub RemoveUnusedGradeScales()
        [Shared].DeleteUnusedGradeScales(Me)
    End Sub
    Public Sub RemoveUnusedScaledScores()
        [Shared].DeleteUnusedScaledScores(Me)
    End Sub

    ''' <summary>
    ''' With no group, adds the overall group and puts every question in it. False when a group
    ''' already existed.
    ''' </summary>
    Public Function AddDefaultGroup() As Boolean
        ' An existing key is left untouched; the default group is only ever added to a key that
        ' has no group at all.
        If _Groups.HasAny Then Return False
        ' A fresh GUID serves as the ID, so it cannot collide with any group ID that questions
        ' already reference.
        Dim groupID = Guid.NewGuid.ToString
        ' Added to an empty collection, this group comes first, and the rest of the code treats
        ' the first group as the overall group (IsFirst, FirstKey).
        _Groups.Add(groupID, New Group With {.Name = "Overall"}, Nothing, Nothing)
        For Each question In _Items.Items()
            ' Each question joins the new group with a default QuestionGroup, which carries the
            ' default weight.
            If Not question.Groups.Exists(groupID) Then question.Groups.Add(groupID, New QuestionGroup, Nothing, Nothing)
        Next
        Return True
    End Function

    ''' <summary>
    ''' With no version, adds one that lists every question in order. False when a version
    ''' already existed.
    ''' </summary>
    Public Function AddDefaultVersion() As Boolean
        ' Does nothing, and returns False, when any version already exists.
        If _Versions.HasAny Then Return False
        Dim version As New Version
        ' The order of _Items.Keys becomes the exam order of the new version. Its Identifier is
        ' left unset, which passes validation because ValidateVersions returns True early when
        ' there is only one version.
        For Each id In _Items.Keys
            version.Add(id)
        Next
        _Versions.Add(Guid.NewGuid.ToString, version, Nothing, Nothing)
        Return True
    End Function

    Public Function AddDefaults() As Boolean
        ' The version is added first and its result is kept in a variable, so both defaults are
        ' always attempted; the function returns True when either one was added.
        Dim versionAdded = AddDefaultVersion()
        Return AddDefaultGroup() Or versionAdded
    End Function

    ''' <summary>
    ''' Makes this a generic key: numeric correct answers become the 1-based positions of the
    ''' matching answers, as MergeGeneric reads them.
    ''' </summary>
    Public Sub Genericize()
        For Each question In _Items.Items()
            For Each correctAnswer In question.CorrectAnswers.Items()
                ' Looks up the answer whose value matches the correct answer's value; the second
                ' argument is True here.
                Dim answerID = question.Answers.FindByValue(correctAnswer.Value, True)
                ' When a match is found, the correct answer's value becomes that answer's 1-based
                ' position. For example, with answers A, B, C, D and the correct value "C",
                ' IndexOfKey gives 2 and the new value is "3". A correct answer with no match
                ' keeps its value.
                If question.Answers.Exists(answerID) Then correctAnswer.Value = CStr(question.Answers.IndexOfKey(answerID) + 1)
            Next
        Next
        ' The report type is marked generic and the file version is stamped so that the changed
        ' key saves as current.
        ReportType = RQSReportType.GenericGrade
        FileVersion = CurrentFileVersion
    End Sub

    Public Sub MergeGeneric(genericKey As Key)
        [Shared].MergeGenericKey(Me, genericKey)
    End Sub

    Public Sub MergeText(file As String)
        [Shared].MergeTextKey(Me, file)
    End Sub
#End Region

#Region "Scores"
    ''' <summary>
    ''' Extra credit questions and points of a version (default: the first) and group (default:
    ''' the overall group). True when there is any.
    ''' </summary>
    Public Function GetExtraCredit(Optional versionID As Object = Nothing, Optional groupID As Object = Nothing, Optional ByRef numQuestions As Object = 0, Optional ByRef possiblePoints As Object = 0) As Boolean
        ' The questions collection computes its totals for its current VersionID, so that ID is
        ' switched temporarily and restored in Finally, even when the calculation throws.
        Dim previousVersionID = _Questions.VersionID
        Try
            ' A Nothing versionID keeps whatever version the questions collection is already set
            ' to.
            If versionID IsNot Nothing Then _Questions.VersionID = CStr(versionID)
            numQuestions = _Questions.NumExtraCredit(groupID)
            possiblePoints = _Questions.PossibleExtraCreditPoints(groupID)
        Finally
            _Questions.VersionID = previousVersionID
        End Try
        ' numQuestions is ByRef Object, so the caller also receives the count; the return value is
        ' just whether that count is above zero.
        Return CInt(numQuestions) > 0
    End Function

    ''' <summary>
    ''' Uses the same VersionID swap-and-restore as GetExtraCredit, so a caller's version selection
    ''' is left unchanged.
    ''' </summary>
    Public Function CalculateTotalPossibleScore(Optional versionID As Object = Nothing, Optional groupID As Object = Nothing, Optional includeExtraCredit As Boolean = True) As Double
        Dim previousVersionID = _Questions.VersionID
        Try
            If versionID IsNot Nothing Then _Questions.VersionID = CStr(versionID)
            ' Objective and subjective points both hold the extra credit questions' points.
            Dim total = _Questions.PossibleObjectivePoints(groupID) + _Questions.PossibleSubjectivePoints(groupID)
            ' For example, if the objective and subjective points together give 50 and the extra
            ' credit points are 5, the result is 45 when extra credit is excluded and 50
            ' otherwise.
            If Not includeExtraCredit Then total -= _Questions.PossibleExtraCreditPoints(groupID)
            Return total
        Finally
            _Questions.VersionID = previousVersionID
        End Try
    End Function

    ''' <summary>
    ''' RQSValue.Undefined (-999) is the sentinel for "not given": the total possible score is then
    ''' computed for the current version and group with extra credit excluded, so extra credit can
    ''' push the percentage above 100. A caller passing -999 on purpose gets the same behaviour.
    ''' </summary>
    Public Function CalculatePercentScore(totalScore As Double, Optional totalPossibleScore As Double = RQSValue.Undefined) As Double
        If totalPossibleScore = RQSValue.Undefined Then totalPossibleScore = CalculateTotalPossibleScore(Nothing, Nothing, False)
        ' A key with no possible points yields 0 instead of a Double division that would produce
        ' Infinity or NaN.
        If totalPossibleScore = 0 Then Return 0
        ' Rounded to RoundDecimals (10) places. For example, 42 of 45 gives 93.3333333333, and 47
        ' of 45 gives 104.4444444444.
        Return Math.Round(totalScore / totalPossibleScore * 100, RQSValue.RoundDecimals)
    End Function

    ''' <summary>
    ''' Inverse of CalculatePercentScore, using the same -999 sentinel; for example, 80 percent of
    ''' 45 gives 36. No zero guard is needed because the operation only multiplies.
    ''' </summary>
    Public Function CalculateTotalScore(percentScore As Double, Optional totalPossibleScore As Double = RQSValue.Undefined) As Double
        If totalPossibleScore = RQSValue.Undefined Then totalPossibleScore = CalculateTotalPossibleScore(Nothing, Nothing, False)
        Return Math.Round(percentScore * totalPossibleScore / 100, RQSValue.RoundDecimals)
    End Function
#End Region

#Region "Validation"
    ''' <summary>
    ''' Every caller writes Return Invalid(...), so a check either throws an Exception carrying the
    ''' resource message or ends the validation with False at the first failure.
    ''' </summary>
    Private Shared Function Invalid(throwException As Boolean, message As String) As Boolean
        If throwException Then Throw New Exception(message)
        Return False
    End Function

    ''' <summary>
    ''' True when the group (default: the overall group) refers to a scaled score that is set up
    ''' completely.
    ''' </summary>
    Public Function ScaledScoreIsValid(Optional groupID As Object = Nothing) As Boolean
        ' Without any group there is no overall group to fall back on, so the answer is False
        ' rather than an error.
        If Not _Groups.HasAny Then Return False
        ' Nothing selects the first group, which is the overall group.
        If groupID Is Nothing Then groupID = _Groups.FirstKey
        If Not _Groups.Exists(groupID) Then Return False
        Dim scaledScoreID = _Groups(groupID).ScaledScoreID
        ' A group whose scaled score ID is empty or points at a missing entry is reported as not
        ' valid.
        If Not _ScaledScores.Exists(scaledScoreID) Then Return False
        ' The second argument is True for learning objective groups and False for the overall
        ' group.
        Return _ScaledScores(scaledScoreID).Validate(Me, Not _Groups.IsFirst(groupID), False)
    End Function

    Public Function Validate(Optional throwException As Boolean = True, Optional ByRef invalidQuestionID As String = Nothing, Optional ByRef invalidVersionID As String = Nothing, Optional ByRef invalidGroupID As String = Nothing) As Boolean
        ' Checks run from the cheapest to the most detailed, and the first one that fails decides
        ' the message.
        If Not _Items.HasAny Then Return Invalid(throwException, My.Resources.ExceptionMissingQuestions)
        If Not _Versions.HasAny Then Return Invalid(throwException, My.Resources.ExceptionNoTestVersions)
        If Not _Groups.HasAny Then
            ' With no group at all, the message depends on whether the key is a survey definition
            ' or an answer key.
            Return Invalid(throwException, If(ReportType = RQSReportType.Survey, My.Resources.ExceptionSurveyDefinitionMissingOverallAnalysisGroup, My.Resources.ExceptionAnswerKeyMissingOverallGroup))
        End If

        For Each questionID In _Items.Keys
            Dim question = _Items(questionID)
            ' Set before each question's checks so that, on failure, the caller learns which
            ' question failed; it is emptied once every question has passed.
            invalidQuestionID = questionID
            ' Graded, subjective and respondent-ID are mutually exclusive roles; any pair of them
            ' is rejected.
            If question.IncludeGrade AndAlso question.SubjectiveField Then Return Invalid(throwException, My.Resources.ExceptionGradedQuestionMarkedAsSubjective)
            If question.IncludeGrade AndAlso question.IDField Then Return Invalid(throwException, My.Resources.ExceptionGradedQuestionMarkedAsRespondentID)
            If question.SubjectiveField AndAlso question.IDField Then Return Invalid(throwException, My.Resources.ExceptionSubjectiveQuestionMarkedAsRespondentID)
            If question.SubjectiveField AndAlso question.PartialCredit Then Return Invalid(throwException, My.Resources.ExceptionSubjectiveQuestionMarkedAsPartialCredit)
            If question.IncludeGrade AndAlso Not question.CorrectAnswers.HasAny Then Return Invalid(throwException, My.Resources.ExceptionMissingCorrectAnswerForGradedQuestion)
            ' Partial credit needs several correct answers, or a correct answer worth its own points.
            If question.IncludeGrade AndAlso question.PartialCredit AndAlso question.NumCorrect < 2 AndAlso Not question.CorrectAnswers.Items().Any(Function(_Answer) _Answer.Points <> RQSValue.Undefined) Then
                Return Invalid(throwException, My.Resources.ExceptionQuestionMarkedAsPartialCreditWithoutMultipleCorrectOrPariallyCorrectAnswers)
            End If
        Next
        invalidQuestionID = String.Empty

        ' A survey needs at least one tallied question; every other report type needs at least one
        ' graded or subjective question.
        Select Case ReportType
            Case RQSReportType.Survey
                If _Questions.NumTallied(Nothing) = 0 Then Return Invalid(throwException, My.Resources.ExceptionNoTalliedQuestions)
            Case Else
                If _Questions.NumGradedOrSubjective(Nothing) = 0 Then Return Invalid(throwException, My.Resources.ExceptionNoGradedQuestions)
        End Select

        ' Versions are checked with positions before groups, so version mismatches in the overall
        ' group are reported ahead of those in learning objectives.
        If Not ValidateVersions(throwException, invalidVersionID, invalidGroupID, True) Then Return False
        If Not ValidateGroups(throwException, invalidGroupID, invalidVersionID) Then Return False

        For Each groupID In _Groups.Keys
            invalidGroupID = groupID
            Dim group = _Groups(groupID)
            ' A grade scale ID that is set must exist and be valid itself; an empty ID means the
            ' group uses no grade scale.
            If Not String.IsNullOrWhiteSpace(group.GradeScaleID) Then
                If Not _GradeScales.Exists(group.GradeScaleID) Then Return Invalid(throwException, My.Resources.ExceptionInvalidGradeScale)
                If Not _GradeScales(group.GradeScaleID).Validate(throwException) Then Return False
            End If
            ' Only a scaled score that exists is validated here, so an ID with no matching entry
            ' is not reported; ScaledScoreIsValid returns False for such a group.
            If Not String.IsNullOrWhiteSpace(group.ScaledScoreID) AndAlso _ScaledScores.Exists(group.ScaledScoreID) Then
                If Not _ScaledScores(group.ScaledScoreID).Validate(Me, Not _Groups.IsFirst(groupID), throwException) Then Return False
            End If
        Next
        invalidGroupID = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Every group holds questions, a learning objective holds more than extra credit, and every
    ''' version has the same counts and points in each learning objective as the first version.
    ''' </summary>
    Public Function ValidateGroups(Optional throwException As Boolean = True, Optional ByRef invalidGroupID As String = Nothing, Optional ByRef invalidVersionID As String = Nothing) As Boolean
        ' Group membership is judged through the first version's question list, so questions
        ' outside the first version do not count toward any group.
        Dim firstVersion = _Versions.First
        For Each groupID In _Groups.Keys
            invalidGroupID = groupID
            Dim isOverall = _Groups.IsFirst(groupID)
            ' IDs in the version that are no longer in _Items are skipped by the Exists test.
            Dim inGroup = firstVersion.Keys.Where(Function(_ID) _Items.Exists(_ID) AndAlso _Items(_ID).Groups.Exists(groupID)).ToList
            If Not inGroup.Any Then
                Return Invalid(throwException, If(isOverall, My.Resources.ExceptionNoQuestionsInAnalysisGroup, My.Resources.ExceptionNoQuestionsInLearningObjective))
            End If
            ' The overall group only needs to hold questions; its comparison across versions is
            ' done by ValidateVersions instead.
            If isOverall Then Continue For
            ' For example, a learning objective whose two graded questions are both extra credit
            ' fails, while one that has no graded or subjective question passes this check because
            ' scored is empty.
            Dim scored = inGroup.Where(Function(_ID) _Items(_ID).IsGradedOrSubjective).ToList
            If scored.Any AndAlso scored.All(Function(_ID) _Items(_ID).ExtraCredit) Then
                Return Invalid(throwException, My.Resources.ExceptionLearningObjectiveWithOnlyExtraCreditQuestions)
            End If
            ' The first version is compared with itself as well, which always matches, so a key
            ' with a single version passes this loop.
            For Each versionID In _Versions.Keys
                invalidVersionID = versionID
                Dim message = CompareWithFirstVersion(_Versions(versionID), groupID, False)
                If message IsNot Nothing Then Return Invalid(throwException, message)
            Next
        Next
        invalidGroupID = String.Empty
        invalidVersionID = String.Empty
        Return True
    End Function

    ''' <summary>
    ''' Several versions need an identifier question that each version holds (at the same
    ''' position when validatePositions), distinct identifiers, as many questions as the first
    ''' version, and the same overall counts and points.
    ''' </summary>
    Public Function ValidateVersions(Optional throwException As Boolean = True, Optional ByRef invalidVersionID As String = Nothing, Optional ByRef invalidGroupID As String = Nothing, Optional validatePositions As Boolean = True) As Boolean
        If Not _Versions.HasAny Then Return Invalid(throwException, My.Resources.ExceptionNoTestVersions)
        ' A single version needs no identifier question, no distinct identifier and no comparison.
        If Not _Versions.HasMultiple Then Return True

        Dim identifierID = _Versions.IdentifierQuestionID
        If String.IsNullOrWhiteSpace(identifierID) OrElse Not _Items.Exists(identifierID) Then Return Invalid(throwException, My.Resources.ExceptionNoTestVersionIdentifierQuestion)
        Dim firstVersion = _Versions.First
        Dim identifiers As New HashSet(Of String)
        ' When there are no groups, overallGroupID is Nothing and the point comparison at the end
        ' of the loop is skipped.
        Dim overallGroupID As Object = If(_Groups.HasAny, _Groups.FirstKey, Nothing)
        ' Set up front so that any failure inside the loop is reported against the overall group
        ' as well as the version.
        invalidGroupID = CStr(overallGroupID)

        For Each versionID In _Versions.Keys
            invalidVersionID = versionID
            Dim version = _Versions(versionID)
            If String.IsNullOrWhiteSpace(version.Identifier) Then Return Invalid(throwException, My.Resources.ExceptionMissingVersionID)
            ' HashSet.Add returns False for a repeat, so two versions both identified as "A" fail
            ' here. The default string comparer is case sensitive, so "a" and "A" count as
            ' different identifiers.
            If Not identifiers.Add(version.Identifier) Then Return Invalid(throwException, My.Resources.ExceptionDuplicateVersionIDs)
            If Not version.Exists(identifierID) Then Return Invalid(throwException, My.Resources.ExceptionTestVersionMissingIdentifierQuestion)
            ' The identifier question must sit at the same index in every version, presumably so
            ' that its answer can be read before the version is known; the check is skipped when
            ' validatePositions is False.
            If validatePositions AndAlso version.IndexOfKey(identifierID) <> firstVersion.IndexOfKey(identifierID) Then
                Return Invalid(throwException, My.Resources.ExceptionTestVersionIdentifierInDifferentPosition)
            End If
            If version.Count <> firstVersion.Count Then Return Invalid(throwException, My.Resources.ExceptionVersionsWithDifferentNumbersOfQuestions)
            ' With several versions, every non-survey version needs at least two graded questions
            ' in the overall group.
            If ReportType <> RQSReportType.Survey AndAlso version.NumGraded(Me, overallGroupID) < 2 Then
                Return Invalid(throwException, My.Resources.ExceptionLessThanTwoGradedQuestionsWithTestVersions)
            End If
            If _Versions.VersionType = RQSVersionType.Advanced Then
                ' A scrambled version reorders the first version's questions.
                If firstVersion.Keys.Any(Function(_ID) Not version.Exists(_ID)) Then Return Invalid(throwException, My.Resources.ExceptionDifferentSetOfScrambledQuestions)
            ElseIf validatePositions Then
                ' A standard version asks, at each position, a question with the same choices.
                For index = 0 To version.Count - 1
                    ' Every type other than Advanced gets this position-by-position check when
                    ' validatePositions is set: the questions at the same index must offer
                    ' identical choices, compared through their string form.
                    Dim answers = _Items(version.KeyFromIndex(index)).Answers.ValuesAsString()
                    If answers <> _Items(firstVersion.KeyFromIndex(index)).Answers.ValuesAsString() Then
                        Return Invalid(throwException, My.Resources.ExceptionDifferentResponseChoicesForQuestionsInSamePosition)
                    End If
                Next
            End If
            If overallGroupID IsNot Nothing Then
                ' True selects the overall messages; the version's counts and points in the
                ' overall group must match those of the first version.
                Dim message = CompareWithFirstVersion(version, overallGroupID, True)
                If message IsNot Nothing Then Return Invalid(throwException, message)
            End If
        Next
        invalidVersionID = String.Empty
        invalidGroupID = String.Empty
        Return True
    End Function

    ' The message for the first count or points sum that differs from the first version's, or
    ' Nothing.
    Private Function CompareWithFirstVersion(version As Version, groupID As Object, overall As Boolean) As String
        Dim first = _Versions.First
        ' Counts are compared first and then points, in the fixed order graded, subjective, extra
        ' credit; the overall flag only selects which set of resource messages is returned.
        If version.NumGraded(Me, groupID) <> first.NumGraded(Me, groupID) Then
            Return If(overall, My.Resources.ExceptionDifferentNumberOfObjectiveQuestions, My.Resources.ExceptionObjectiveDifferentNumberOfObjectiveQuestions)
        End If
        If version.NumSubjective(Me, groupID) <> first.NumSubjective(Me, groupID) Then
            Return If(overall, My.Resources.ExceptionDifferentNumberOfSubjectiveQuestions, My.Resources.ExceptionObjectiveDifferentNumberOfSubjectiveQuestions)
        End If
        If version.NumExtraCredit(Me, groupID) <> first.NumExtraCredit(Me, groupID) Then
            Return If(overall, My.Resources.ExceptionDifferentNumberOfExtraCreditQuestions, My.Resources.ExceptionObjectiveDifferentNumberOfExtraCreditQuestions)
        End If
        ' Points are Doubles compared for exact equality, so sums that differ by any amount are
        ' reported as different.
        If version.PossibleObjectivePoints(Me, groupID) <> first.PossibleObjectivePoints(Me, groupID) Then
            Return If(overall, My.Resources.ExceptionDifferentNumberOfPossibleObjectivePoints, My.Resources.ExceptionObjectiveDifferentNumberOfPossibleObjectivePoints)
        End If
        If version.PossibleSubjectivePoints(Me, groupID) <> first.PossibleSubjectivePoints(Me, groupID) Then
            Return If(overall, My.Resources.ExceptionDifferentNumberOfPossibleSubjectivePoints, My.Resources.ExceptionObjectiveDifferentNumberOfPossibleSubjectivePoints)
        End If
        If version.PossibleExtraCreditPoints(Me, groupID) <> first.PossibleExtraCreditPoints(Me, groupID) Then
            Return If(overall, My.Resources.ExceptionDifferentNumberOfPossibleExtraCreditPoints, My.Resources.ExceptionObjectiveDifferentNumberOfPossibleExtraCreditPoints)
        End If
        Return Nothing
    End Function
#End Region

#Region "Files"
    ''' <summary>
    ''' Opens a key file: plain XML, or zipped and encrypted as SaveFile writes it. A legacy key
    ''' is handed to the LoadLegacyKey handler; without one, False.
    ''' </summary>
    Public Function OpenFile(file As String) As Boolean
        ' An empty path and a missing file throw instead of returning False, so False always means
        ' an unhandled legacy key.
        If String.IsNullOrWhiteSpace(file) Then Throw New ArgumentNullException(NameOf(file))
        If Not IO.File.Exists(file) Then Throw New FileNotFoundException(Nothing, file)

        ' The legacy check runs before anything else is read, and a legacy key is never cleared
        ' here; the handler fills it.
        If [Shared].IsLegacyKeyFile(file) Then
            ' LoadLegacyKeyEvent is the delegate behind the event and is Nothing when no handler
            ' is attached.
            If LoadLegacyKeyEvent Is Nothing Then Return False
            RaiseEvent LoadLegacyKey(file, Me)
            ' True once the event has been raised, whatever the handler did with the file.
            Return True
        End If

        Dim contents As String
        Using stream As Stream = IO.File.OpenRead(file)
            ' The same open stream goes through the zip test and then to either reader, so one
            ' file handle serves both formats.
            If [Shared].IsZipped(stream) Then
                ' The entry is read as ASCII text, matching the encoding SaveFile uses when it
                ' adds the entry, and is then decrypted with the key's TDes.
                Using zip = ZipFile.Read(stream), entryStream = zip(KeyEntryName).OpenReader(), reader As New StreamReader(entryStream, Encoding.ASCII)
                    contents = [Shared].Decrypt(KeyTDes, reader.ReadToEnd)
                End Using
            Else
                ' The encoding is taken from the byte order mark; an unencrypted SaveFile writes
                ' UTF-16 with a mark.
                Using reader As New StreamReader(stream, [Shared].DetectEncodingFromByteOrderMark(stream))
                    contents = reader.ReadToEnd
                End Using
            End If
        End Using
        ' Text that does not start like XML is rejected before it is parsed; for an encrypted file
        ' this is where a failed decryption shows up.
        If Not [Shared].HasXMLHeader(contents) Then Throw New Exception(My.Resources.ExceptionKeyInvalidFormat)

        Dim xmlDoc As New XmlDocument
        xmlDoc.LoadXml(contents)
        Dim root = xmlDoc.DocumentElement
        ' The root must be KY, the element WriteKey opens with; a header file (root HS) or any
        ' other XML is rejected here.
        If root Is Nothing OrElse root.Name <> "KY" Then Throw New Exception(My.Resources.ExceptionKeyInvalidFormat)
        ' Clear runs only after the document has parsed and its root has been checked, so a
        ' malformed file leaves the current key untouched; a failure inside LoadKey can still
        ' leave it partly loaded.
        Clear()
        LoadKey(root)
        Return True
    End Function

    ''' <summary>
    ''' Saves the key as XML; with encrypt, the XML is encrypted through TDes and zipped.
    ''' </summary>
    Public Function SaveFile(file As String, Optional encrypt As Boolean = True) As Boolean
        If String.IsNullOrWhiteSpace(file) Then Throw New ArgumentNullException(NameOf(file))
        ' Stamped before writing, so the saved KY element always carries the current version and
        ' the key itself reports it afterwards.
        FileVersion = CurrentFileVersion
        Dim xml = WriteXml(AddressOf WriteKey)
        If encrypt Then
            ' The encrypted text goes into a single ASCII entry, and ZipFile.Save writes the
            ' archive to the path.
            Dim encrypted = [Shared].Encrypt(KeyTDes, xml)
            Using zip As New ZipFile
                zip.AddEntry(KeyEntryName, encrypted, Encoding.ASCII)
                zip.Save(file)
            End Using
        Else
            ' Plain saves are UTF-16 with a byte order mark, matching the encoding named in the
            ' XML declaration that WriteXml writes.
            IO.File.WriteAllText(file, xml, Encoding.Unicode)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Saves the report headers alone as XML.
    ''' </summary>
    Public Function SaveHeader(headerFile As String) As Boolean
        ' The file's root is HS, laid out exactly as inside a key file, so LoadHeader reads it
        ' with the same LoadHeaders.
        IO.File.WriteAllText(headerFile, WriteXml(AddressOf WriteHeaders), Encoding.Unicode)
        Return True
    End Function

    ''' <summary>
    ''' Replaces the report headers with those of a file SaveHeader wrote; False when it holds
    ''' none.
    ''' </summary>
    Public Function LoadHeader(headerFile As String) As Boolean
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(headerFile)
        ' The path is relative to the document node, so it only matches an HS root; for a full key
        ' file, whose root is KY, the result is Nothing and the method returns False.
        Dim headers = TryCast(xmlDoc.SelectSingleNode("HS"), XmlElement)
        If headers Is Nothing Then Return False
        ' The existing headers are only replaced once an HS root has been found.
        _Headers.Clear()
        LoadHeaders(headers)
        Return True
    End Function

    ''' <summary>
    ''' Serialises the key by streaming text into memory; the XmlDocument only serves as a factory
    ''' for the elements whose markup is written.
    ''' </summary>
    Private Function WriteXml(write As Action(Of XmlDocument, StreamWriter)) As String
        Dim xmlDoc As New XmlDocument
        Using memory As New MemoryStream
            ' Little-endian UTF-16 with no byte order mark, so decoding with Encoding.Unicode
            ' yields a string that starts directly with the declaration.
            Using stream As New StreamWriter(memory, New UnicodeEncoding(False, False))
                ' Written by hand because the document itself is never saved; the writer callbacks
                ' emit every element as text.
                stream.Write("<?xml version=""1.0"" encoding=""utf-16""?>")
                write(xmlDoc, stream)
            End Using
            ' The inner Using has already flushed and closed the writer; ToArray still returns the
            ' bytes of a closed MemoryStream.
            Return Encoding.Unicode.GetString(memory.ToArray)
        End Using
    End Function

    ' An element is written as its opening tag; its children follow and the caller closes it.
    Private Shared Sub WriteOpen(stream As StreamWriter, element As XmlElement)
        ' A new element has no children, so OuterXml is self-closing; for example, <GC id="x"
        ' Name="A" /> becomes <GC id="x" Name="A" >, and the caller later writes children and the
        ' closing tag.
        stream.Write(CStr([Shared].Replace(element.OuterXml, "/>", ">")))
    End Sub

    Private Shared Function NewElement(xmlDoc As XmlDocument, name As String, ParamArray attributes() As Object) As XmlElement
        Dim element = xmlDoc.CreateElement(name)
        ' The attributes arrive as alternating name and value pairs, for example ("id", "x",
        ' "Name", "A") is read at indexes 0 and 2; a trailing name without a value is ignored.
        For index = 0 To attributes.Length - 2 Step 2
            Dim value = attributes(index + 1)
            ' Doubles are written in invariant form, Booleans as CInt (True becomes -1, False
            ' becomes 0, which Flag reads back), and anything else through CStr.
            Dim text = If(TypeOf value Is Double, [Shared].DoubleToInvariantString(CDbl(value)), If(TypeOf value Is Boolean, CStr(CInt(value)), CStr(value)))
            ' Each value passes through EscapeXML before SetAttribute, and Text on the loading
            ' side reverses this with UnescapeXML.
            element.SetAttribute(CStr(attributes(index)), [Shared].EscapeXML(text))
        Next
        Return element
    End Function

    Private Sub WriteKey(xmlDoc As XmlDocument, stream As StreamWriter)
        ' Sections are written as KY attributes, properties, headers, then grade scales, scaled
        ' scores, groups, questions and versions; LoadKey finds each one by path.
        WriteOpen(stream, NewElement(xmlDoc, "KY", "FileVersion", FileVersion, "Name", Name, "Template", Template, "Description", Description, "Notes", Notes, "NumPages", NumPages, "ReportType", CInt(ReportType)))
        [Shared].SaveProperties(xmlDoc, stream, _Properties)
        WriteHeaders(xmlDoc, stream)

        stream.Write("<GS>")
        For Each id In _GradeScales.Keys
            Dim scale = _GradeScales(id)
            WriteOpen(stream, NewElement(xmlDoc, "GC", "id", id, "Name", scale.Name))
            [Shared].SaveProperties(xmlDoc, stream, scale.Properties)
            For Each item In scale
                ' One self-closing GI per grade scale item, holding its grade and start value;
                ' LoadKey adds them back in the same order.
                stream.Write(NewElement(xmlDoc, "GI", "Grade", item.Grade, "StartValue", item.StartValue).OuterXml)
            Next
            stream.Write("</GC>")
        Next
        stream.Write("</GS>")

        stream.Write("<SS>")
        For Each id In _ScaledScores.Keys
            ' The scaled score's own text form keeps its database credentials encrypted.
            WriteOpen(stream, NewElement(xmlDoc, "SC", "id", id, "VA", _ScaledScores(id).ToString("=", vbTab)))
            [Shared].SaveProperties(xmlDoc, stream, _ScaledScores(id).Properties)
            stream.Write("</SC>")
        Next
        stream.Write("</SS>")

        stream.Write("<GP>")
        For Each id In _Groups.Keys
            Dim group = _Groups(id)
            ' Grade scale and scaled score references are stored as plain ID attributes, and
            ' LoadKey reads them back without checking them.
            WriteOpen(stream, NewElement(xmlDoc, "GR", "id", id, "Name", group.Name, "Description", group.Description, "Benchmark", group.Benchmark, "GradeScaleID", group.GradeScaleID, "ScaledScoreID", group.ScaledScoreID))
            [Shared].SaveProperties(xmlDoc, stream, group.Properties)
            stream.Write("</GR>")
        Next
        stream.Write("</GP>")

        stream.Write("<IT>")
        For Each id In _Items.Keys
            WriteQuestion(xmlDoc, stream, id, _Items(id))
        Next
        stream.Write("</IT>")

        ' The identifier question ID sits on the VS wrapper rather than on any single version,
        ' mirroring where the collection keeps it.
        WriteOpen(stream, NewElement(xmlDoc, "VS", "IdentifierQuestionID", _Versions.IdentifierQuestionID))
        For Each id In _Versions.Keys
            Dim version = _Versions(id)
            ' The version's question IDs in exam order, joined by tabs into QS; LoadKey splits
            ' them back on the same tab character.
            WriteOpen(stream, NewElement(xmlDoc, "VE", "id", id, "Identifier", version.Identifier, "QS", version.AsString(vbTab)))
            [Shared].SaveProperties(xmlDoc, stream, version.Properties)
            stream.Write("</VE>")
        Next
        stream.Write("</VS>")
        stream.Write("</KY>")
    End Sub

    Private Sub WriteHeaders(xmlDoc As XmlDocument, stream As StreamWriter)
        stream.Write("<HS>")
        ' The headers' own properties come before the HE entries, in the same layout for both key
        ' files and header files.
        [Shared].SaveProperties(xmlDoc, stream, _Headers.Properties)
        For Each id In _Headers.Keys
            stream.Write(NewElement(xmlDoc, "HE", "id", id, "VA", _Headers(id)).OuterXml)
        Next
        stream.Write("</HS>")
    End Sub

    Private Shared Sub WriteQuestion(xmlDoc As XmlDocument, stream As StreamWriter, id As String, question As Question)
        With question
            ' The attribute names here are the ones LoadQuestion reads back, so any rename must be
            ' made on both sides.
            WriteOpen(stream, NewElement(xmlDoc, "QU", "id", id, "Name", .Name, "Text", .Text, "Benchmark", .Benchmark,
                "IncludeGrade", .IncludeGrade, "IncludeTally", .IncludeTally, "DataType", CInt(.DataType),
                "MultipleText", .MultipleText, "MultipleValue", .MultipleValue, "BlankText", .BlankText, "BlankValue", .BlankValue,
                "MissingText", .MissingText, "MissingValue", .MissingValue, "NAValue", .NAValue, "MultiplesPermitted", .MultiplesPermitted,
                "IDField", .IDField, "SubjectiveField", .SubjectiveField, "CorrectAnd", .CorrectAnd, "ExtraCredit", .ExtraCredit, "PartialCredit", .PartialCredit,
                "Difficulty", .Difficulty, "Reference", .Reference, "Topic", .Topic, "Keywords", .Keywords, "Miscellaneous", .Miscellaneous, "Notes", .Notes))
            [Shared].SaveProperties(xmlDoc, stream, .Properties)
            ' Points are always written as one PT element; LoadQuestion tolerates a missing one.
            stream.Write(NewElement(xmlDoc, "PT", "Correct", .Points.Correct, "Incorrect", .Points.Incorrect, "NoResponse", .Points.NoResponse, "RangeMin", .Points.RangeMin, "RangeMax", .Points.RangeMax).OuterXml)
            For Each answerID In .Answers.Keys
                Dim answer = .Answers(answerID)
                WriteOpen(stream, NewElement(xmlDoc, "AN", "id", answerID, "VA", answer.Value, "Code", answer.Code))
                [Shared].SaveProperties(xmlDoc, stream, answer.Properties)
                stream.Write("</AN>")
            Next
            For Each answerID In .CorrectAnswers.Keys
                Dim answer = .CorrectAnswers(answerID)
                ' A correct answer's Points may be RQSValue.Undefined, which Validate reads as the
                ' answer having no points of its own.
                WriteOpen(stream, NewElement(xmlDoc, "CA", "id", answerID, "VA", answer.Value, "Code", answer.Code, "Points", answer.Points))
                [Shared].SaveProperties(xmlDoc, stream, answer.Properties)
                stream.Write("</CA>")
            Next
            For Each groupID In .Groups.Keys
                ' Each group membership carries the question's weight in that group, keyed by the
                ' group's ID.
                WriteOpen(stream, NewElement(xmlDoc, "QG", "id", groupID, "Weight", .Groups(groupID).Weight))
                [Shared].SaveProperties(xmlDoc, stream, .Groups(groupID).Properties)
                stream.Write("</QG>")
            Next
            stream.Write("</QU>")
        End With
    End Sub

    Private Shared Function Text(element As XmlElement, name As String) As String
        ' GetAttribute returns an empty string for an absent attribute, and that string is what
        ' the helper receives.
        Return [Shared].UnescapeXML(element.GetAttribute(name))
    End Function
    Private Shared Function Number(element As XmlElement, name As String) As Double
        Return [Shared].InvariantStringToDouble(element.GetAttribute(name))
    End Function
    Private Shared Function Flag(element As XmlElement, name As String) As Boolean
        Return [Shared].CBoolean(element.GetAttribute(name))
    End Function
    Private Shared Function Children(element As XmlElement, path As String) As IEnumerable(Of XmlElement)
        ' An XPath relative to the element, for example "GS/GC" reaches the grade scales inside
        ' the GS section.
        Return element.SelectNodes(path).Cast(Of XmlElement)()
    End Function

    Private Sub LoadKey(root As XmlElement)
        FileVersion = Text(root, "FileVersion")
        Name = Text(root, "Name")
        Template = Text(root, "Template")
        Description = Text(root, "Description")
        Notes = Text(root, "Notes")
        ' Integers and enums are read back through Number and then CInt, because NewElement wrote
        ' them as text.
        NumPages = CInt(Number(root, "NumPages"))
        ReportType = CType(CInt(Number(root, "ReportType")), RQSReportType)
        [Shared].LoadProperties(root, _Properties)
        Dim headers = TryCast(root.SelectSingleNode("HS"), XmlElement)
        ' A key file without an HS section simply keeps the empty headers left by Clear.
        If headers IsNot Nothing Then LoadHeaders(headers)

        For Each element In Children(root, "GS/GC")
            Dim scale As New GradeScale With {.Name = Text(element, "Name")}
            [Shared].LoadProperties(element, scale.Properties)
            For Each item In Children(element, "GI")
                scale.Add(New GradeScaleItem With {.Grade = Text(item, "Grade"), .StartValue = Number(item, "StartValue")})
            Next
            ' Each collection is rebuilt under the ID stored in its id attribute, so references
            ' between groups, questions and versions still line up after the load.
            _GradeScales.Add(Text(element, "id"), scale, Nothing, Nothing)
        Next
        For Each element In Children(root, "SS/SC")
            ' The scaled score is rebuilt from the VA text that ToString("=", vbTab) produced on
            ' save.
            Dim score As New ScaledScore(Text(element, "VA"))
            [Shared].LoadProperties(element, score.Properties)
            _ScaledScores.Add(Text(element, "id"), score, Nothing, Nothing)
        Next
        For Each element In Children(root, "GP/GR")
            Dim group As New Group With {.Name = Text(element, "Name"), .Description = Text(element, "Description"), .Benchmark = Number(element, "Benchmark"), .GradeScaleID = Text(element, "GradeScaleID"), .ScaledScoreID = Text(element, "ScaledScoreID")}
            [Shared].LoadProperties(element, group.Properties)
            _Groups.Add(Text(element, "id"), group, Nothing, Nothing)
        Next
        For Each element In Children(root, "IT/QU")
            _Items.Add(Text(element, "id"), LoadQuestion(element), Nothing, Nothing)
        Next
        Dim versions = TryCast(root.SelectSingleNode("VS"), XmlElement)
        If versions IsNot Nothing Then
            For Each element In Children(versions, "VE")
                Dim version As New Version With {.Identifier = Text(element, "Identifier")}
                Dim questionIDs = Text(element, "QS")
                ' An empty QS leaves the version without any questions instead of adding a single
                ' empty ID.
                If Not String.IsNullOrEmpty(questionIDs) Then version.AddDelimitedStrings(questionIDs, vbTab)
                [Shared].LoadProperties(element, version.Properties)
                _Versions.Add(Text(element, "id"), version, Nothing, Nothing)
            Next
            ' Read only when a VS section exists; otherwise the identifier stays empty from Clear.
            _Versions.IdentifierQuestionID = Text(versions, "IdentifierQuestionID")
        End If
    End Sub

    Private Sub LoadHeaders(headers As XmlElement)
        [Shared].LoadProperties(headers, _Headers.Properties)
        For Each element In Children(headers, "HE")
            ' Entries are stored through the indexer instead of Add, keyed by the HE element's id.
            _Headers(Text(element, "id")) = Text(element, "VA")
        Next
    End Sub

    Private Shared Function LoadQuestion(element As XmlElement) As Question
        ' Every attribute WriteQuestion writes is read back here; Integer fields such as NAValue
        ' and MultiplesPermitted go through Number and CInt.
        Dim question As New Question With {
            .Name = Text(element, "Name"), .Text = Text(element, "Text"), .Benchmark = Number(element, "Benchmark"),
            .IncludeGrade = Flag(element, "IncludeGrade"), .IncludeTally = Flag(element, "IncludeTally"),
            .DataType = CType(CInt(Number(element, "DataType")), RQSDataType),
            .MultipleText = Text(element, "MultipleText"), .MultipleValue = Number(element, "MultipleValue"),
            .BlankText = Text(element, "BlankText"), .BlankValue = Number(element, "BlankValue"),
            .MissingText = Text(element, "MissingText"), .MissingValue = Number(element, "MissingValue"),
            .NAValue = CInt(Number(element, "NAValue")), .MultiplesPermitted = CInt(Number(element, "MultiplesPermitted")),
            .IDField = Flag(element, "IDField"), .SubjectiveField = Flag(element, "SubjectiveField"), .CorrectAnd = Flag(element, "CorrectAnd"),
            .ExtraCredit = Flag(element, "ExtraCredit"), .PartialCredit = Flag(element, "PartialCredit"),
            .Difficulty = Text(element, "Difficulty"), .Reference = Text(element, "Reference"), .Topic = Text(element, "Topic"),
            .Keywords = Text(element, "Keywords"), .Miscellaneous = Text(element, "Miscellaneous"), .Notes = Text(element, "Notes")}
        [Shared].LoadProperties(element, question.Properties)
        Dim points = TryCast(element.SelectSingleNode("PT"), XmlElement)
        ' Without a PT element, the question keeps the points a new Question starts with.
        If points IsNot Nothing Then
            question.Points.Correct = Number(points, "Correct")
            question.Points.Incorrect = Number(points, "Incorrect")
            question.Points.NoResponse = Number(points, "NoResponse")
            question.Points.RangeMin = Number(points, "RangeMin")
            question.Points.RangeMax = Number(points, "RangeMax")
        End If
        For Each answerElement In Children(element, "AN")
            Dim answer As New Answer With {.Value = Text(answerElement, "VA"), .Code = Text(answerElement, "Code")}
            [Shared].LoadProperties(answerElement, answer.Properties)
            ' Answers are added in file order, which preserves the 1-based positions that
            ' Genericize assigns.
            question.Answers.Add(Text(answerElement, "id"), answer, Nothing, Nothing)
        Next
        For Each answerElement In Children(element, "CA")
            Dim answer As New CorrectAnswer With {.Value = Text(answerElement, "VA"), .Code = Text(answerElement, "Code"), .Points = Number(answerElement, "Points")}
            [Shared].LoadProperties(answerElement, answer.Properties)
            question.CorrectAnswers.Add(Text(answerElement, "id"), answer, Nothing, Nothing)
        Next
        For Each groupElement In Children(element, "QG")
            Dim group As New QuestionGroup With {.Weight = Number(groupElement, "Weight")}
            [Shared].LoadProperties(groupElement, group.Properties)
            question.Groups.Add(Text(groupElement, "id"), group, Nothing, Nothing)
        Next
        Return question
    End Function
#End Region

#Region "Enumerations"
    ''' <summary>
    ''' Stored as its integer value in the QU element's DataType attribute.
    ''' </summary>
    Public Enum RQSDataType
        Numeric = 1
        Text = 2
    End Enum
    Public Enum RQSMultiplesPermitted
        No = 0
        All = 1
    End Enum
    Public Enum RQSReportDataType
        Numeric = 1
        Text = 2
    End Enum
    ''' <summary>
    ''' Stored as an integer on KY. Survey switches Validate to tallied-question checks and skips
    ''' the two-graded-question rule for versions, and Genericize sets GenericGrade.
    ''' </summary>
    Public Enum RQSReportType
        None = 0
        Grade = 1
        Survey = 2
        GenericGrade = 3
    End Enum
    Public Enum RQSScaledScoreCriteria
        None = 0
        Overall = 1
        Objective = 2
        Subjective = 3
        LearningObjective = 4
    End Enum
    Public Enum RQSScaledScoreValues
        None = 0
        DBTotal = 1
        DBPercent = 2
        DBPercentile = 3
        DBScore = 4
        DBGrade = 5
    End Enum
    ''' <summary>
    ''' Mixes sentinels with a setting: Undefined (-999) marks a value that was not given, such as a
    ''' possible score or a correct answer's points, and RoundDecimals (10) is the digit count
    ''' passed to Math.Round.
    ''' </summary>
    Public Enum RQSValue
        Undefined = -999
        ClassAverage = -998
        RoundDecimals = 10
    End Enum
    ''' <summary>
    ''' Only Advanced changes validation, where versions may reorder the first version's questions;
    ''' every other value gets the position-by-position choice check.
    ''' </summary>
    Public Enum RQSVersionType
        None = 0
        Standard = 1
        Advanced = 2
        Identifier = 3
        Answer = 4
    End Enum
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards against disposing the collections more than once.
    ''' </summary>
    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The collections are disposed only on an explicit Dispose, never on a finalizer path
        ' where disposing is False.
        If Not disposedValue AndAlso disposing Then
            _Properties.Dispose()
            _Headers.Dispose()
            _Items.Dispose()
            _Versions.Dispose()
            _Groups.Dispose()
            _GradeScales.Dispose()
            _ScaledScores.Dispose()
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Nothing is left for a finalizer once the collections have been disposed, so finalization
        ' is suppressed.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
