' Reads and writes data-validation profiles as JSON, and holds the rule, condition and action
' types that those files map onto. Loading parses the file, remaps every stored question reference
' onto the current template, and reports the worst compatibility level it meets. The ReferenceMap
' then gets rebuilt from the template. Saving clears review flags before writing. At run time a
' Rule's conditions are joined into one Boolean expression that DataTable.Compute evaluates, and
' its actions rewrite the per-question data and flag lists by template index. Each Rule reaches
' its owning Profile's ReferenceMap through a back-reference, so that reference must be set before
' validating or evaluating.
Option Explicit On

Imports System.IO
Imports System.Linq
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Zalbevio.Remark.Data.Validation.Persistence.Profile

Friend Module Persistence

#Region "Persistence"

#Region "Rule Editor"

    ''' <summary>
    ''' Builds a Rule straight from the editor grids through the ToConditions and ToActions
    ''' extensions. The returned Rule's Profile back-reference is left unset, and it must be
    ''' assigned before Validate, IsSatisfied or ApplyActions, because all three read it.
    ''' </summary>
    Public Function RuleEditorAsRule(criteriaGrid As DataGridView, actionGrid As DataGridView, templateRefs As TemplateReferences) As Rule
        Return New Rule() With {.Conditions = criteriaGrid.ToConditions(templateRefs),
                                .Actions = actionGrid.ToActions()}
    End Function

#End Region

    Friend Function SaveValidationProfile(profile As Profile, filename As String, progressBar As ToolStripProgressBar) As Boolean

        ' A profile with no rules is not written; the progress bar is left untouched and the
        ' caller gets False.
        If Not profile.Rules.Any Then
            Return False
        End If

        progressBar.Value = 0
        progressBar.Visible = True
        ' One step per rule plus one for the file write, so for 3 rules Maximum is 4 and the bar
        ' ends full after the write.
        progressBar.Maximum = profile.Rules.Count + 1

        For Each r In profile.Rules
            ' IsFlaggedForReview is serialized, so flags raised while loading are cleared here and
            ' do not persist in the saved file.
            r.ResetFlaggedQuestions()
            progressBar.Increment(1)
        Next

        File.WriteAllText(filename, profile.ToJson())
        ' Name is only updated after WriteAllText returns, so if the write throws the profile
        ' keeps its previous file name.
        profile.Name = filename
        progressBar.Increment(1)

        Return True

    End Function

    Friend Function LoadProfile(filename As String, templateReferences As TemplateReferences, ByRef compatibility As Validator.ProfileCompatibility) As Profile

        ' FromJson returns Nothing for blank text, and in that case compatibility is returned
        ' unchanged to the caller.
        Dim loadedProfile As Profile = Profile.FromJson(File.ReadAllText(filename))
        If loadedProfile Is Nothing Then
            Return Nothing
        End If
        loadedProfile.Migrate()
        loadedProfile.Name = filename

        ' Compatibility is ranked Match, then Compatible, then Incompatible, and the loops below
        ' only ever move it toward Incompatible. For example, question results of Match,
        ' Compatible and Match give Compatible, and a single Incompatible result fixes it at
        ' Incompatible.
        compatibility = Validator.ProfileCompatibility.Match

        For Each r In loadedProfile.Rules

            ' Restores the back-reference that JsonIgnore drops, so the rule can reach this
            ' profile's ReferenceMap.
            r.Profile = loadedProfile

            For Each c In r.Conditions

                Dim questionCompatibility As Validator.ProfileCompatibility = Validator.ProfileCompatibility.Match
                ' This lookup relies on the ReferenceMap read from the file, which holds the names
                ' and indices as they were when saved. It has to run before SetTemplateReferences
                ' replaces that map at the end of this method.
                Dim question = loadedProfile.ProfileQuestionAsTemplateQuestion(c.Question, templateReferences, questionCompatibility)

                If question IsNot Nothing Then
                    ' Replaces the stored id with the current template's key, so ids that matched
                    ' only by name or by position are rewritten to the new template.
                    c.Question = New QuestionReference(question.Key)
                Else
                    c.Question.Reset()
                End If

                Select Case questionCompatibility
                    Case Validator.ProfileCompatibility.Compatible
                        If compatibility = Validator.ProfileCompatibility.Match Then
                            compatibility = Validator.ProfileCompatibility.Compatible
                        End If
                    Case Validator.ProfileCompatibility.Incompatible
                        compatibility = Validator.ProfileCompatibility.Incompatible
                End Select

                ' Only Incompatible questions are flagged. This includes questions that were
                ' matched by position alone, which get a template question but may now point at a
                ' different question.
                c.Question.IsFlaggedForReview = (questionCompatibility = Validator.ProfileCompatibility.Incompatible)

            Next

            For Each a In r.Actions

                ' An index loop is used because matched entries are replaced in the list by new
                ' QuestionReference objects.
                For i = 0 To a.Questions.Count - 1

                    Dim q = a.Questions(i)
                    Dim questionCompatibility As Validator.ProfileCompatibility = Validator.ProfileCompatibility.Match
                    Dim question = loadedProfile.ProfileQuestionAsTemplateQuestion(q, templateReferences, questionCompatibility)

                    If question IsNot Nothing Then
                        a.Questions(i) = New QuestionReference(question.Key)
                    Else
                        a.Questions(i).Reset()
                    End If

                    Select Case questionCompatibility
                        Case Validator.ProfileCompatibility.Compatible
                            If compatibility = Validator.ProfileCompatibility.Match Then
                                compatibility = Validator.ProfileCompatibility.Compatible
                            End If
                        Case Validator.ProfileCompatibility.Incompatible
                            compatibility = Validator.ProfileCompatibility.Incompatible
                    End Select

                    a.Questions(i).IsFlaggedForReview = (questionCompatibility = Validator.ProfileCompatibility.Incompatible)

                Next

            Next

        Next

        ' Rebuilds both reference maps from the current template now that every reference uses
        ' current template keys.
        loadedProfile.SetTemplateReferences(templateReferences)

        Return loadedProfile

    End Function

    Friend Function OpenValidationProfile(filename As String, templateReferences As TemplateReferences, ByRef compatibilty As Validator.ProfileCompatibility) As Profile

        ' Starts from Match so that, when LoadProfile returns Nothing early without touching it,
        ' the prompt is skipped and Nothing is returned.
        compatibilty = Validator.ProfileCompatibility.Match

        Dim loadedProfile As Profile = LoadProfile(filename, templateReferences, compatibilty)

        If compatibilty <> Validator.ProfileCompatibility.Match Then

            ' The question box defaults to No, so the less-than-exact profile is accepted only
            ' when the user explicitly answers Yes.
            If MessageBox.Show(String.Format(My.Resources.Resources.IncompatibleProfileMessage, vbCrLf), My.Resources.Resources.IncompatibleProfileTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Return Nothing
            End If

            ' Clearing Name and setting IsDirty make the remapped profile behave as unsaved with
            ' no file, so it is not saved back over the file it came from without a new name.
            loadedProfile.Name = String.Empty
            loadedProfile.IsDirty = True

        End If

        Return loadedProfile

    End Function

#Region "Types as per Profile Schema"

    Public Class RuleComboListItem

        Public Property Id As String
        Public Property Name As String

        Public Sub New(id As String, name As String)
            Me.Id = id
            Me.Name = name
        End Sub

    End Class

    ''' <summary>
    ''' Records a question's display name and its template-based index; an Index of -1 stands for no
    ''' position.
    ''' </summary>
    Public Class Reference
        Public Property Name As String = String.Empty
        Public Property Index As Integer = -1

        Public Sub New()
        End Sub

        Public Sub New(name As String, index As Integer)
            Me.Name = name
            Me.Index = index
        End Sub

    End Class

    ''' <summary>
    ''' Read-only copy of a ReferenceMap entry, holding its key as Id and its index, for lookups
    ''' keyed by name.
    ''' </summary>
    Public Class NameReference
        Public ReadOnly Property Id As String = String.Empty
        Public ReadOnly Property Index As Integer = -1

        Public Sub New(reference As KeyValuePair(Of String, Reference))
            Me.Id = reference.Key
            Me.Index = reference.Value.Index
        End Sub

    End Class

    Public Class ReverseLookupReference
        Inherits Dictionary(Of String, NameReference)
    End Class

    Public Class Profile

        Public Sub New()
            ' Version records the schema in effect when the profile is created; SchemaVersion
            ' itself carries JsonIgnore, so only this string reaches the file.
            Me.Version = SchemaVersion.ToString()
        End Sub

        Public Sub New(template As Template)
            Me.Version = SchemaVersion.ToString()
            SetTemplateReferences(New TemplateReferences(template))
        End Sub

        ''' <summary>
        ''' Rules is serialized, while each rule's Profile back-reference is not.
        ''' </summary>
        Public Property Rules As New List(Of Rule)

        <JsonIgnore>
        Public ReadOnly Property SchemaVersion As New Version(1, 0)

        Public Property Version As String
        Public Property Name As String = String.Empty
        ''' <summary>
        ''' Keyed by template question key. Each value holds that question's name and index, and it
        ''' is saved with the profile so that a later load can still find questions whose keys have
        ''' changed.
        ''' </summary>
        Public Property ReferenceMap As Dictionary(Of String, Reference) = New Dictionary(Of String, Reference)

        <JsonIgnore>
        Public ReadOnly Property ReverseReferenceMap As New ReverseLookupReference

        ''' <summary>
        ''' Clears and refills both maps. Passing Nothing leaves them empty, which makes every later
        ''' Condition.IsValid and Action.IsValid lookup fail.
        ''' </summary>
        Public Sub SetTemplateReferences(templateRefs As TemplateReferences)

            ' Assign the reference collections

            ReferenceMap.Clear()
            ReverseReferenceMap.Clear()

            If templateRefs IsNot Nothing Then

                For Each q In templateRefs.QuestionNamesByQuestion
                    Dim question = q.Key
                    Dim name = q.Value
                    ReferenceMap(question.Key) = New Reference(name, question.ReturnTemplateBasedIndex)
                Next

                For Each r In ReferenceMap
                    ' When two questions share a name, the later one overwrites the earlier one in
                    ' the reverse map, while ReferenceMap still keeps both keys.
                    ReverseReferenceMap(r.Value.Name) = New NameReference(r)
                Next

            End If

        End Sub

        <JsonIgnore>
        Public Property IsDirty As Boolean
            Get
                Return _isDirty
            End Get
            Set(value As Boolean)
                ' The event only fires on a real change, so setting the same value again raises
                ' nothing.
                If _isDirty <> value Then
                    _isDirty = value
                    RaiseEvent DirtyStateChanged()
                End If
            End Set
        End Property

        Private _isDirty As Boolean

        Public Function ProfileQuestionAsTemplateQuestion(questionReference As QuestionReference, templateRefs As TemplateReferences) As Question
            ' Passes a constant to the ByRef parameter, so the compatibility result is computed
            ' but thrown away.
            Return ProfileQuestionAsTemplateQuestion(questionReference, templateRefs, Validator.ProfileCompatibility.Match)
        End Function

        ''' <summary>
        ''' Tries three matches in order. A match by current key gives Match. A match by the saved
        ''' name gives Compatible. A match by the saved position gives Incompatible, though the
        ''' question found there is still returned. An id absent from ReferenceMap is Incompatible
        ''' and returns Nothing.
        ''' </summary>
        Public Function ProfileQuestionAsTemplateQuestion(questionReference As QuestionReference, templateRefs As TemplateReferences, ByRef compatibility As Validator.ProfileCompatibility) As Question

            ' Reset at entry so that callers can pass in any value and still get a correct result
            ' on every path.
            compatibility = Validator.ProfileCompatibility.Match

            If questionReference Is Nothing Then
                Return Nothing
            End If

            Dim question = templateRefs.FindQuestion(questionReference.Id)
            If question IsNot Nothing Then
                Return question
            End If

            If Not ReferenceMap.ContainsKey(questionReference.Id) Then
                compatibility = Validator.ProfileCompatibility.Incompatible
                Return Nothing
            End If

            Dim name = ReferenceMap(questionReference.Id).Name

            question = templateRefs.FindQuestion(name, TemplateReferences.SearchType.ByName)
            If question IsNot Nothing Then
                compatibility = Validator.ProfileCompatibility.Compatible
                Return question
            End If

            compatibility = Validator.ProfileCompatibility.Incompatible

            Dim index = ReferenceMap(questionReference.Id).Index

            ' The saved index is only used when it falls inside the current template's question
            ' count; for example, index 7 against 5 questions gives Nothing.
            If index >= 0 AndAlso index < templateRefs.Questions.Count Then
                Return templateRefs.Questions.ElementAt(index)
            Else
                Return Nothing
            End If

        End Function

        Public Function Validate() As Boolean
            Return Validate(True)
        End Function

        ''' <summary>
        ''' Stops at the first rule that fails, so in verbose mode at most one message is shown. An
        ''' empty rule list fails silently even when verbose.
        ''' </summary>
        Public Function Validate(verbose As Boolean) As Boolean

            If Not Rules.Any Then
                Return False
            End If

            Dim ruleCount = 0

            For Each r In Rules
                ruleCount += 1
                ' ruleCount is 1-based, so the first rule is reported as rule 1 in the message
                ' title.
                If Not r.Validate(verbose, String.Format(My.Resources.Resources.DataValidationRuleFormatErrorTitle, ruleCount)) Then
                    Return False
                End If
            Next

            Return True

        End Function

#Region "Migration"

        Public Sub Migrate()
            Dim pv = New Version(Me.Version)
            If pv.Equals(Me.SchemaVersion) Then
            End If
        End Sub

#End Region

#Region "JSON"

        Public Function ToJson() As String
            Return JsonSerializer.Serialize(Me, GetType(Profile))
        End Function

        Public Shared Function FromJson(json As String) As Profile

            If String.IsNullOrWhiteSpace(json) Then
                Return Nothing
            End If

            Dim profile As Profile = Nothing

            ' Deserialization runs through the public setters, so Rule.Profile stays Nothing until
            ' LoadProfile assigns it.
            profile = JsonSerializer.Deserialize(Of Profile)(json)

            DecodeValueResources(profile)

            Return profile

        End Function

        ''' <summary>
        ''' Each key in a condition's EncodedValueMap stands for an encoded marker in the stored
        ''' Value. Every occurrence of that marker is replaced by the keyword text that
        ''' DataTransform.ValueKeyword gives for the mapped keyword type.
        ''' </summary>
        Private Shared Sub DecodeValueResources(profile As Profile)

            For Each r In profile.Rules
                For Each c In r.Conditions
                    For Each m In c.EncodedValueMap
                        Dim encodedKeyword = m.Key
                        c.Value = c.Value.Replace(encodedKeyword, DataTransform.ValueKeyword(m.Value))
                    Next
                Next
            Next

        End Sub

#End Region

        ''' <summary>
        ''' Points to a template question by key. Reset empties the Id, and a later IsValid then
        ''' fails unless ReferenceMap holds an empty key.
        ''' </summary>
        Public Class QuestionReference

            Public Property Id As String
            Public Property IsFlaggedForReview As Boolean

            Public Sub New()
            End Sub

            Public Sub New(id As String)
                Me.Id = id
            End Sub

            Public Sub Reset()
                Me.Id = String.Empty
                Me.IsFlaggedForReview = False
            End Sub

        End Class

        Public Event DirtyStateChanged()

    End Class

    Public Class Rule

        <JsonIgnore>
        Public Property Profile As Profile
        Public Property Conditions As List(Of Condition) = New List(Of Condition)
        Public Property Actions As List(Of Action) = New List(Of Action)

        ''' <summary>
        ''' Clears review flags on every condition and action question, so a flag left from an
        ''' earlier load does not survive a save.
        ''' </summary>
        Public Sub ResetFlaggedQuestions()

            For Each c In Me.Conditions
                c.Question.IsFlaggedForReview = False
            Next

            For Each a In Me.Actions
                a.Questions.ForEach(Sub(q) q.IsFlaggedForReview = False)
            Next

        End Sub

        Public Function ToJson() As String
            Return JsonSerializer.Serialize(Me)
        End Function

        Public Function Validate() As Boolean
            Return Validate(True, My.Resources.Resources.DataValidationFormatErrorTitle)
        End Function

        Public Function Validate(verbose As Boolean) As Boolean
            Return Validate(verbose, My.Resources.Resources.DataValidationFormatErrorTitle)
        End Function

        ''' <summary>
        ''' Checks run in a fixed order: conditions first, then actions, and the first failure ends
        ''' the check. Message indices are 1-based. A rule with no actions passes, because the
        ''' actions loop simply does not run.
        ''' </summary>
        Public Function Validate(verbose As Boolean, messageTitle As String) As Boolean

            If Not Me.Conditions.Any Then
                If verbose Then
                    MessageBox.Show(My.Resources.Resources.DataValidationFormatErrorNoCriteria, messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return False
            End If

            For i = 0 To Me.Conditions.Count - 1

                Dim condition = Me.Conditions(i)

                If condition Is Nothing Then
                    If verbose Then
                        MessageBox.Show(String.Format(My.Resources.Resources.DataValidationFormatErrorCriterionNotComplete, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Return False
                End If

                Dim errorDetails As String = String.Empty

                If Not condition.IsValid(Me.Profile, errorDetails) Then
                    If verbose Then
                        MessageBox.Show(String.Format(errorDetails, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Return False
                End If

                ' Only the last condition may have no link, and every earlier one must have And or
                ' Or. For example, links And, Or, None pass, while And, None, None fail at
                ' condition 2 with the missing And/Or message.
                If i = Me.Conditions.Count - 1 Then
                    If condition.Link <> Condition.StatementLink.None Then
                        If verbose Then
                            MessageBox.Show(String.Format(My.Resources.Resources.DataValidationFormatErrorCriterionNotComplete, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                Else
                    If condition.Link = Condition.StatementLink.None Then
                        If verbose Then
                            MessageBox.Show(String.Format(My.Resources.Resources.DataValidationFormatErrorMissingAndOr, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                End If

            Next

            For i = 0 To Me.Actions.Count - 1

                Dim action = Me.Actions(i)

                Dim errorDetails As String = String.Empty

                ' When the action is Nothing, IsValid is never called, so errorDetails stays empty
                ' and the generic not-complete message is used in its place.
                If action Is Nothing OrElse Not action.IsValid(Me.Profile, errorDetails) Then
                    If verbose Then
                        If String.IsNullOrEmpty(errorDetails) Then
                            errorDetails = My.Resources.Resources.DataValidationFormatErrorActionNotComplete
                        End If
                        MessageBox.Show(String.Format(errorDetails, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    Return False
                End If

                ' Actions follow the same link rule as conditions, except that And is the only
                ' joining link allowed.
                If i = Me.Actions.Count - 1 Then
                    If action.Link <> Action.ActionLink.None Then
                        If verbose Then
                            MessageBox.Show(String.Format(My.Resources.Resources.DataValidationFormatErrorActionNotComplete, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                Else
                    If action.Link = Action.ActionLink.None Then
                        If verbose Then
                            MessageBox.Show(String.Format(My.Resources.Resources.DataValidationFormatErrorMissingAnd, CStr(i + 1)), messageTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End If
                        Return False
                    End If
                End If

            Next

            Return True

        End Function

        ''' <summary>
        ''' Builds a text expression such as "(True and False)" from each condition's parentheses,
        ''' result and link, and lets DataTable.Compute evaluate it. For example, GroupStart 1 with
        ''' And, then False with GroupEnd 1, produces "(True and False)", which evaluates to False.
        ''' </summary>
        Public Function IsSatisfied(data As List(Of String), flags As List(Of String), templateRefs As TemplateReferences) As Boolean

            Try

                ' Create the evaluator expression
                Dim evaluatorBuilder As New System.Text.StringBuilder

                For Each condition In Me.Conditions

                    ' A condition whose question cannot be resolved is skipped completely, along
                    ' with its parentheses and link, so the rest of the expression closes up
                    ' without it.
                    Dim evalQuestion = Me.Profile.ProfileQuestionAsTemplateQuestion(condition.Question, templateRefs)

                    If evalQuestion IsNot Nothing Then

                        Dim evalQuestionIndex = evalQuestion.ReturnTemplateBasedIndex()
                        Dim evalArgs = New DataTransform.DataEvaluationArgs(data, flags, evalQuestionIndex, condition.Value, condition.Operator, templateRefs)

                        ' The link is appended before the closing parentheses, so a group's
                        ' closing count belongs on the condition that has no link, or on one whose
                        ' link is followed by a further condition.
                        evaluatorBuilder.Append(New String("("c, condition.GroupStart))

                        ' StringBuilder.Append(Boolean) writes "True" or "False", which DataTable
                        ' expressions accept as literals.
                        evaluatorBuilder.Append(condition.IsConditionMet(evalArgs))

                        Select Case condition.Link
                            Case Condition.StatementLink.And
                                evaluatorBuilder.Append(" and ")
                            Case Condition.StatementLink.Or
                                evaluatorBuilder.Append(" or ")
                        End Select

                        evaluatorBuilder.Append(New String(")"c, condition.GroupEnd))

                    End If

                Next

                Dim statement = evaluatorBuilder.ToString()

                ' If no condition resolved, the statement is empty and the rule counts as not
                ' satisfied, so it never fires by default.
                If String.IsNullOrWhiteSpace(statement) Then
                    Return False
                End If

                Using dt = New DataTable()
                    Return CBool(dt.Compute(statement, Nothing))
                End Using

            Catch ex As Exception
                ' A malformed expression, such as unbalanced parentheses or a link left dangling,
                ' makes Compute throw. The error is logged here and the rule is treated as not
                ' satisfied.
                Common.WriteEventLogEntry(ex)
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Changes entries of data and flags in place by template index and returns each index that
        ''' was touched once, in the order it was first touched.
        ''' </summary>
        Public Function ApplyActions(ByRef data As List(Of String), ByRef flags As List(Of String), templateRefs As TemplateReferences) As List(Of Integer)

            Dim results As New List(Of Integer)

            For Each a In Me.Actions

                For Each q In a.Questions

                    Dim actionQuestion = Me.Profile.ProfileQuestionAsTemplateQuestion(q, templateRefs)

                    If actionQuestion IsNot Nothing Then

                        Dim actionQuestionIndex = actionQuestion.ReturnTemplateBasedIndex()

                        ' Indices of -1 and indices past the end of the target list are skipped
                        ' silently and are not reported in the results.
                        If actionQuestionIndex <> -1 Then

                            Select Case a.Action

                                Case ActionType.ClearFlags
                                    If actionQuestionIndex < flags.Count Then
                                        ' Flags are stored as numeric strings, so the entry is
                                        ' parsed, masked and written back as the string form of
                                        ' the integer.
                                        flags(actionQuestionIndex) = CStr(ApplyActionUpdateFlags(flags(actionQuestionIndex), a, True))
                                        results.Add(actionQuestionIndex)
                                    End If

                                Case ActionType.SetFlags
                                    If actionQuestionIndex < flags.Count Then
                                        flags(actionQuestionIndex) = CStr(ApplyActionUpdateFlags(flags(actionQuestionIndex), a, False))
                                        results.Add(actionQuestionIndex)
                                    End If

                                Case ActionType.SetData
                                    If actionQuestionIndex < data.Count Then
                                        Dim keywordMatchResults = DataTransform.ExecuteKeywordMatch(a.Value, data, flags, templateRefs)
                                        ' The value is run through keyword matching first; if no
                                        ' keyword matches, the action's literal Value is written
                                        ' unchanged.
                                        data(actionQuestionIndex) = If(keywordMatchResults.IsMatch, keywordMatchResults.Value, a.Value)
                                        results.Add(actionQuestionIndex)
                                    End If

                            End Select

                        End If

                    End If

                Next

            Next

            ' A question named by several actions is reported only once.
            Return results.Distinct.ToList

        End Function

        ''' <summary>
        ''' Returns the new flag integer. Any selection that includes None gives 0, so both setting
        ''' and clearing then leave "0".
        ''' </summary>
        Private Function ApplyActionUpdateFlags(flags As String, action As Action, isClearing As Boolean) As Integer

            If action.Flags.Contains(FlagType.None) Then
                Return 0
            End If

            ' Add the flags of the relevant conditions

            Dim actionFlags As Integer = action.Flags.Sum(Function(flag) CType(flag, Integer))

            ' Val reads the leading number and yields 0 for text that is not numeric, so an empty
            ' flag entry starts from 0.
            Dim flagsValue As Integer = CInt(Val(flags))

            ' For example, with a current value of "5" (binary 101) and a mask of 4, clearing
            ' gives 1 and setting leaves 5.
            If isClearing Then

                ' Turn the flags off

                Return flagsValue And (Not actionFlags)

            Else

                ' Turn relevant flags on

                Return flagsValue Or actionFlags

            End If

        End Function

    End Class

    Public Class Condition

        Public Enum StatementLink
            None = 0
            [And]
            [Or]
        End Enum

        ''' <summary>
        ''' GroupStart and GroupEnd are counts of opening and closing parentheses written around
        ''' this condition in IsSatisfied's expression.
        ''' </summary>
        Public Property Question As QuestionReference = New QuestionReference
        Public Property [Operator] As String
        Public Property Value As String
        Public Property EncodedValueMap As Dictionary(Of String, DataTransform.ValueKeywordType)
        Public Property GroupStart As Integer
        Public Property GroupEnd As Integer
        Public Property Link As StatementLink

        ''' <summary>
        ''' Checks are made against the profile's ReferenceMap, so a question id that is absent from
        ''' the current template's keys is rejected.
        ''' </summary>
        Public Function IsValid(profile As Profile, ByRef errorDetails As String) As Boolean

            errorDetails = String.Empty

            If Me.Question Is Nothing Then
                errorDetails = My.Resources.Resources.ConditionMissingQuestion
                Return False
            End If

            If Not profile.ReferenceMap.ContainsKey(Me.Question.Id) Then
                errorDetails = My.Resources.Resources.ConditionInvalidQuestion
                Return False
            End If

            If String.IsNullOrWhiteSpace((Me.Operator)) Then
                errorDetails = My.Resources.Resources.ConditionMissingOperator
                Return False
            End If

            ' Check that the operator corresponds to the type

            Dim keywordMatchResults = DataTransform.ExecuteKeywordMatch(Me.Value)

            ' Values whose keyword match turns on a bitwise comparison only allow the operators =,
            ' <> and %x%.
            If keywordMatchResults.IsMatch AndAlso keywordMatchResults.BitwiseComparison.Enabled Then
                If Me.Operator <> "=" AndAlso
                    Me.Operator <> "<>" AndAlso
                    Me.Operator <> "%x%" Then
                    errorDetails = My.Resources.Resources.ConditionInvalidOperator
                    Return False
                End If
            End If

            Return True

        End Function

        Public Function IsConditionMet(evalArgs As DataTransform.DataEvaluationArgs) As Boolean
            Return DataTransform.IsConditionMet(evalArgs)
        End Function

    End Class

    Public Class Action

        Public Enum ActionLink
            None = 0
            [And]
        End Enum

        Public Property Action As ActionType

        Public Property Questions As List(Of QuestionReference) = New List(Of QuestionReference)

        ''' <summary>
        ''' Selecting None overrides every other flag: the getter then returns a new list holding
        ''' only None, and changes made to that list do not reach the stored list.
        ''' </summary>
        Public Property Flags As List(Of FlagType)
            Get
                If _flags.Contains(FlagType.None) Then
                    Return New List(Of FlagType) From {FlagType.None}
                End If
                Return _flags
            End Get
            Set(value As List(Of FlagType))
                _flags = value
            End Set
        End Property

        Private _flags As New List(Of FlagType)

        Public Property Value As String
        Public Property Link As ActionLink

        Public Function IsValid(profile As Profile, ByRef errorDetails As String) As Boolean

            errorDetails = String.Empty

            ' Only SetFlags, ClearFlags and SetData are accepted; any other action value fails
            ' with the no-action message.
            Select Case Me.Action

                Case ActionType.SetFlags, ActionType.ClearFlags, ActionType.SetData

                    ' Validate the questions

                    If Me.Questions Is Nothing OrElse Not Me.Questions.Any Then
                        errorDetails = My.Resources.Resources.ActionMissingQuestion
                        Return False
                    End If

                    For Each q In Me.Questions
                        If Not profile.ReferenceMap.ContainsKey(q.Id) Then
                            errorDetails = My.Resources.Resources.ActionInvalidQuestion
                            Return False
                        End If
                    Next

                    ' Check the flags

                    Select Case Me.Action
                        ' Only the flag actions need flags. SetData needs none, and its Value is
                        ' not checked here.
                        Case ActionType.SetFlags, ActionType.ClearFlags
                            If Me.Flags Is Nothing OrElse Not Me.Flags.Any Then
                                errorDetails = My.Resources.Resources.ActionNoFlagsSpecified
                                Return False
                            End If
                    End Select

                    ' Else the value must correspond to the question type (validate when applying)

                Case Else
                    errorDetails = My.Resources.Resources.ActionNoAction
                    Return False

            End Select

            Return True

        End Function

    End Class

#End Region

#End Region

End Module
