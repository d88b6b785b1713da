Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Analysis.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ExceptionAnswerKeyMissingOverallGroup() As String
            Get
                Return ResourceManager.GetString("ExceptionAnswerKeyMissingOverallGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentNumberOfExtraCreditQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentNumberOfExtraCreditQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentNumberOfObjectiveQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentNumberOfObjectiveQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentNumberOfPossibleExtraCreditPoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentNumberOfPossibleExtraCreditPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentNumberOfPossibleObjectivePoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentNumberOfPossibleObjectivePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentNumberOfPossibleSubjectivePoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentNumberOfPossibleSubjectivePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentNumberOfSubjectiveQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentNumberOfSubjectiveQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentResponseChoicesForQuestionsInSamePosition() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentResponseChoicesForQuestionsInSamePosition", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDifferentSetOfScrambledQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionDifferentSetOfScrambledQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDuplicateVersionIDs() As String
            Get
                Return ResourceManager.GetString("ExceptionDuplicateVersionIDs", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFailedToLoadLegacyAnswerKey() As String
            Get
                Return ResourceManager.GetString("ExceptionFailedToLoadLegacyAnswerKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGenericKeyCorrectAnswersMissingInActiveKey() As String
            Get
                Return ResourceManager.GetString("ExceptionGenericKeyCorrectAnswersMissingInActiveKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGenericKeySupportsVersionsButBaseKeyDoesNot() As String
            Get
                Return ResourceManager.GetString("ExceptionGenericKeySupportsVersionsButBaseKeyDoesNot", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGenericKeyTooManyGradedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionGenericKeyTooManyGradedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGenericKeyTooManySubjectiveQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionGenericKeyTooManySubjectiveQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGradedQuestionMarkedAsRespondentID() As String
            Get
                Return ResourceManager.GetString("ExceptionGradedQuestionMarkedAsRespondentID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGradedQuestionMarkedAsSubjective() As String
            Get
                Return ResourceManager.GetString("ExceptionGradedQuestionMarkedAsSubjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGradeScaleLastItemMustHaveStartValueOfZero() As String
            Get
                Return ResourceManager.GetString("ExceptionGradeScaleLastItemMustHaveStartValueOfZero", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGradeScaleStartValuesOutOfOrder() As String
            Get
                Return ResourceManager.GetString("ExceptionGradeScaleStartValuesOutOfOrder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidGradeScale() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidGradeScale", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidScaledScoreDatabaseConnection() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidScaledScoreDatabaseConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidScaledScoreFieldName() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidScaledScoreFieldName", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidScaledScorePrimaryLookupCriteria() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidScaledScorePrimaryLookupCriteria", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidScaledScoreType() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidScaledScoreType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionKeyInvalidFormat() As String
            Get
                Return ResourceManager.GetString("ExceptionKeyInvalidFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionLearningObjectiveReferencedByScaledScoreNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionLearningObjectiveReferencedByScaledScoreNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionLearningObjectiveWithOnlyExtraCreditQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionLearningObjectiveWithOnlyExtraCreditQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionLessThanTwoGradedQuestionsWithTestVersions() As String
            Get
                Return ResourceManager.GetString("ExceptionLessThanTwoGradedQuestionsWithTestVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingCorrectAnswerForGradedQuestion() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingCorrectAnswerForGradedQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingGradeScaleValue() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingGradeScaleValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingVersionID() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingVersionID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoGradedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionNoGradedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoQuestionsInAnalysisGroup() As String
            Get
                Return ResourceManager.GetString("ExceptionNoQuestionsInAnalysisGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoQuestionsInLearningObjective() As String
            Get
                Return ResourceManager.GetString("ExceptionNoQuestionsInLearningObjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoRangesInGradeScale() As String
            Get
                Return ResourceManager.GetString("ExceptionNoRangesInGradeScale", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTalliedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTalliedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTestVersionIdentifierQuestion() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTestVersionIdentifierQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTestVersions() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTestVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveDifferentNumberOfExtraCreditQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveDifferentNumberOfExtraCreditQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveDifferentNumberOfObjectiveQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveDifferentNumberOfObjectiveQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveDifferentNumberOfPossibleExtraCreditPoints() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveDifferentNumberOfPossibleExtraCreditPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveDifferentNumberOfPossibleObjectivePoints() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveDifferentNumberOfPossibleObjectivePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveDifferentNumberOfPossibleSubjectivePoints() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveDifferentNumberOfPossibleSubjectivePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveDifferentNumberOfSubjectiveQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveDifferentNumberOfSubjectiveQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPercentilesAsScaledScoreLookupValue() As String
            Get
                Return ResourceManager.GetString("ExceptionPercentilesAsScaledScoreLookupValue", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMarkedAsPartialCreditWithoutMultipleCorrectOrPariallyCorrectAnswers() As String
            Get
                Return ResourceManager.GetString("ExceptionQuestionMarkedAsPartialCreditWithoutMultipleCorrectOrPariallyCorrectAnswers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionScaledScoreInvalidPrimaryLookupForLearningObjective() As String
            Get
                Return ResourceManager.GetString("ExceptionScaledScoreInvalidPrimaryLookupForLearningObjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionScaledScoreInvalidSecondaryLookupForLearningObjective() As String
            Get
                Return ResourceManager.GetString("ExceptionScaledScoreInvalidSecondaryLookupForLearningObjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionScaledScoreMissingPrimaryMinMaxScoreField() As String
            Get
                Return ResourceManager.GetString("ExceptionScaledScoreMissingPrimaryMinMaxScoreField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionScaledScoreMissingSecondaryMinMaxScoreField() As String
            Get
                Return ResourceManager.GetString("ExceptionScaledScoreMissingSecondaryMinMaxScoreField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionSubjectiveQuestionMarkedAsPartialCredit() As String
            Get
                Return ResourceManager.GetString("ExceptionSubjectiveQuestionMarkedAsPartialCredit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionSubjectiveQuestionMarkedAsRespondentID() As String
            Get
                Return ResourceManager.GetString("ExceptionSubjectiveQuestionMarkedAsRespondentID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionSurveyDefinitionMissingOverallAnalysisGroup() As String
            Get
                Return ResourceManager.GetString("ExceptionSurveyDefinitionMissingOverallAnalysisGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTestVersionIdentifierInDifferentPosition() As String
            Get
                Return ResourceManager.GetString("ExceptionTestVersionIdentifierInDifferentPosition", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTestVersionMissingIdentifierQuestion() As String
            Get
                Return ResourceManager.GetString("ExceptionTestVersionMissingIdentifierQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTextKeyCorrectAnswersMissingInActiveKey() As String
            Get
                Return ResourceManager.GetString("ExceptionTextKeyCorrectAnswersMissingInActiveKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTextKeyDuplicateVersionIdentifier() As String
            Get
                Return ResourceManager.GetString("ExceptionTextKeyDuplicateVersionIdentifier", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTextKeyInvalidFormat() As String
            Get
                Return ResourceManager.GetString("ExceptionTextKeyInvalidFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTextKeyMultipleVersionsWithoutTestVersionIdentifer() As String
            Get
                Return ResourceManager.GetString("ExceptionTextKeyMultipleVersionsWithoutTestVersionIdentifer", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTextKeyTooManyGradedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionTextKeyTooManyGradedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTextKeyVersionsVaryingSetsOfGradedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionTextKeyVersionsVaryingSetsOfGradedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionVersionsWithDifferentNumbersOfQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionVersionsWithDifferentNumbersOfQuestions", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
