Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.AnswerKey.Resources", GetType(Resources).Assembly)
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
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ExceptionAddScaleItems() As String
            Get
                Return ResourceManager.GetString("ExceptionAddScaleItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCreateTempDirectory() As String
            Get
                Return ResourceManager.GetString("ExceptionCreateTempDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDisparateCorrectPoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDisparateCorrectPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDisparateDataType() As String
            Get
                Return ResourceManager.GetString("ExceptionDisparateDataType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDisparateHandleMultiplesFlag() As String
            Get
                Return ResourceManager.GetString("ExceptionDisparateHandleMultiplesFlag", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDisparateIncorrectPoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDisparateIncorrectPoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDisparateNonResponsePoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDisparateNonResponsePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDisparateSubjectivePoints() As String
            Get
                Return ResourceManager.GetString("ExceptionDisparateSubjectivePoints", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDuplicateGradeLabel() As String
            Get
                Return ResourceManager.GetString("ExceptionDuplicateGradeLabel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDuplicateVersion() As String
            Get
                Return ResourceManager.GetString("ExceptionDuplicateVersion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionGenericKeyTooManyAnswers() As String
            Get
                Return ResourceManager.GetString("ExceptionGenericKeyTooManyAnswers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImportKeyDisparateGradedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionImportKeyDisparateGradedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImportKeyInvalidAnswerChoice() As String
            Get
                Return ResourceManager.GetString("ExceptionImportKeyInvalidAnswerChoice", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImportKeyTooManyQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionImportKeyTooManyQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionIncompatibleAdvancedKey() As String
            Get
                Return ResourceManager.GetString("ExceptionIncompatibleAdvancedKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionIncompatibleQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionIncompatibleQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionIncompatibleVersions() As String
            Get
                Return ResourceManager.GetString("ExceptionIncompatibleVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidDatabaseConnection() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidDatabaseConnection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPrimaryDatabaseLookupCriteria() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidPrimaryDatabaseLookupCriteria", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidSecondaryDatabaseLookupCriteria() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidSecondaryDatabaseLookupCriteria", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidVersionID() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidVersionID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidVersionIDReference() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidVersionIDReference", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionKeyCorrectAnswers() As String
            Get
                Return ResourceManager.GetString("ExceptionKeyCorrectAnswers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionKeyGradedTracker() As String
            Get
                Return ResourceManager.GetString("ExceptionKeyGradedTracker", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionKeyInvalidFormat() As String
            Get
                Return ResourceManager.GetString("ExceptionKeyInvalidFormat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionKeyNoGradedQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionKeyNoGradedQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingGrade() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingGrade", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingObjective() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingObjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingPrimaryMinMaxScaledScoreField() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingPrimaryMinMaxScaledScoreField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingScaledScoreField() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingScaledScoreField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingSecondaryMinMaxScaledScoreField() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingSecondaryMinMaxScaledScoreField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingVersionID() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingVersionID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoScaleDefined() As String
            Get
                Return ResourceManager.GetString("ExceptionNoScaleDefined", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNotAuthenticated() As String
            Get
                Return ResourceManager.GetString("ExceptionNotAuthenticated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveAllExtraCredit() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveAllExtraCredit", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectiveNoQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectiveNoQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionObjectivesCountMismatch() As String
            Get
                Return ResourceManager.GetString("ExceptionObjectivesCountMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionOverallMissingQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionOverallMissingQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPercentileLookup() As String
            Get
                Return ResourceManager.GetString("ExceptionPercentileLookup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionCountMismatch() As String
            Get
                Return ResourceManager.GetString("ExceptionQuestionCountMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionScaleValues() As String
            Get
                Return ResourceManager.GetString("ExceptionScaleValues", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionStandardKeyAndObjectives() As String
            Get
                Return ResourceManager.GetString("ExceptionStandardKeyAndObjectives", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTooFewGradedQuestionsForVersions() As String
            Get
                Return ResourceManager.GetString("ExceptionTooFewGradedQuestionsForVersions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTooManyVersionQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionTooManyVersionQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionVersionCountMismatch() As String
            Get
                Return ResourceManager.GetString("ExceptionVersionCountMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionVersionQuestionMismatch() As String
            Get
                Return ResourceManager.GetString("ExceptionVersionQuestionMismatch", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelDefaultObjective() As String
            Get
                Return ResourceManager.GetString("LabelDefaultObjective", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelMissingResponse() As String
            Get
                Return ResourceManager.GetString("LabelMissingResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelMultipleResponses() As String
            Get
                Return ResourceManager.GetString("LabelMultipleResponses", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNoResponse() As String
            Get
                Return ResourceManager.GetString("LabelNoResponse", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property PromptContinueSaveInvalidVersions() As String
            Get
                Return ResourceManager.GetString("PromptContinueSaveInvalidVersions", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
