' Strongly typed access to the texts in Resources.resx, in the form of the Visual Basic
' resource designer.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Data.Validation.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ActionClearFlags() As String
            Get
                Return ResourceManager.GetString("ActionClearFlags", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActionInvalidQuestion() As String
            Get
                Return ResourceManager.GetString("ActionInvalidQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActionMissingQuestion() As String
            Get
                Return ResourceManager.GetString("ActionMissingQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActionNoAction() As String
            Get
                Return ResourceManager.GetString("ActionNoAction", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActionNoFlagsSpecified() As String
            Get
                Return ResourceManager.GetString("ActionNoFlagsSpecified", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActionSetData() As String
            Get
                Return ResourceManager.GetString("ActionSetData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ActionSetFlags() As String
            Get
                Return ResourceManager.GetString("ActionSetFlags", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConditionInvalidOperator() As String
            Get
                Return ResourceManager.GetString("ConditionInvalidOperator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConditionInvalidQuestion() As String
            Get
                Return ResourceManager.GetString("ConditionInvalidQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConditionMissingOperator() As String
            Get
                Return ResourceManager.GetString("ConditionMissingOperator", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConditionMissingQuestion() As String
            Get
                Return ResourceManager.GetString("ConditionMissingQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConjunctionAnd() As String
            Get
                Return ResourceManager.GetString("ConjunctionAnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ConjunctionOr() As String
            Get
                Return ResourceManager.GetString("ConjunctionOr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CriteriaValueTip() As String
            Get
                Return ResourceManager.GetString("CriteriaValueTip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property CriteriaValueTipError() As String
            Get
                Return ResourceManager.GetString("CriteriaValueTipError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationFormatErrorActionNotComplete() As String
            Get
                Return ResourceManager.GetString("DataValidationFormatErrorActionNotComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationFormatErrorCriterionNotComplete() As String
            Get
                Return ResourceManager.GetString("DataValidationFormatErrorCriterionNotComplete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationFormatErrorMissingAnd() As String
            Get
                Return ResourceManager.GetString("DataValidationFormatErrorMissingAnd", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationFormatErrorMissingAndOr() As String
            Get
                Return ResourceManager.GetString("DataValidationFormatErrorMissingAndOr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationFormatErrorNoCriteria() As String
            Get
                Return ResourceManager.GetString("DataValidationFormatErrorNoCriteria", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationFormatErrorTitle() As String
            Get
                Return ResourceManager.GetString("DataValidationFormatErrorTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property DataValidationRuleFormatErrorTitle() As String
            Get
                Return ResourceManager.GetString("DataValidationRuleFormatErrorTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagAll() As String
            Get
                Return ResourceManager.GetString("FlagAll", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagBarcode() As String
            Get
                Return ResourceManager.GetString("FlagBarcode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagBlank() As String
            Get
                Return ResourceManager.GetString("FlagBlank", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagDataValidation() As String
            Get
                Return ResourceManager.GetString("FlagDataValidation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagDatabase() As String
            Get
                Return ResourceManager.GetString("FlagDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagDuplicate() As String
            Get
                Return ResourceManager.GetString("FlagDuplicate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagError() As String
            Get
                Return ResourceManager.GetString("FlagError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagIcr() As String
            Get
                Return ResourceManager.GetString("FlagIcr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagImage() As String
            Get
                Return ResourceManager.GetString("FlagImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagInput() As String
            Get
                Return ResourceManager.GetString("FlagInput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagMult() As String
            Get
                Return ResourceManager.GetString("FlagMult", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagNone() As String
            Get
                Return ResourceManager.GetString("FlagNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property FlagOcr() As String
            Get
                Return ResourceManager.GetString("FlagOcr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupStatement() As String
            Get
                Return ResourceManager.GetString("GroupStatement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property GroupStatements() As String
            Get
                Return ResourceManager.GetString("GroupStatements", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IncompatibleProfileMessage() As String
            Get
                Return ResourceManager.GetString("IncompatibleProfileMessage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property IncompatibleProfileTitle() As String
            Get
                Return ResourceManager.GetString("IncompatibleProfileTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordDate() As String
            Get
                Return ResourceManager.GetString("KeywordDate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagBarcode() As String
            Get
                Return ResourceManager.GetString("KeywordFlagBarcode", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagBlank() As String
            Get
                Return ResourceManager.GetString("KeywordFlagBlank", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagDatabase() As String
            Get
                Return ResourceManager.GetString("KeywordFlagDatabase", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagDuplicate() As String
            Get
                Return ResourceManager.GetString("KeywordFlagDuplicate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagError() As String
            Get
                Return ResourceManager.GetString("KeywordFlagError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagIcr() As String
            Get
                Return ResourceManager.GetString("KeywordFlagIcr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagImage() As String
            Get
                Return ResourceManager.GetString("KeywordFlagImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagInput() As String
            Get
                Return ResourceManager.GetString("KeywordFlagInput", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagMult() As String
            Get
                Return ResourceManager.GetString("KeywordFlagMult", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagNone() As String
            Get
                Return ResourceManager.GetString("KeywordFlagNone", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagOcr() As String
            Get
                Return ResourceManager.GetString("KeywordFlagOcr", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordFlagValidation() As String
            Get
                Return ResourceManager.GetString("KeywordFlagValidation", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property KeywordTime() As String
            Get
                Return ResourceManager.GetString("KeywordTime", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property MultiSelectComboTitle() As String
            Get
                Return ResourceManager.GetString("MultiSelectComboTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorBeginsWith() As String
            Get
                Return ResourceManager.GetString("OperatorBeginsWith", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorContains() As String
            Get
                Return ResourceManager.GetString("OperatorContains", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorCustomWildcard() As String
            Get
                Return ResourceManager.GetString("OperatorCustomWildcard", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorEndsWith() As String
            Get
                Return ResourceManager.GetString("OperatorEndsWith", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorEqual() As String
            Get
                Return ResourceManager.GetString("OperatorEqual", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorGreaterThan() As String
            Get
                Return ResourceManager.GetString("OperatorGreaterThan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorGreaterThanOrEqual() As String
            Get
                Return ResourceManager.GetString("OperatorGreaterThanOrEqual", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorLessThan() As String
            Get
                Return ResourceManager.GetString("OperatorLessThan", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorLessThanOrEqual() As String
            Get
                Return ResourceManager.GetString("OperatorLessThanOrEqual", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property OperatorNotEqual() As String
            Get
                Return ResourceManager.GetString("OperatorNotEqual", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TemplateAuthenticationFailed() As String
            Get
                Return ResourceManager.GetString("TemplateAuthenticationFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UngroupStatement() As String
            Get
                Return ResourceManager.GetString("UngroupStatement", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property UngroupStatements() As String
            Get
                Return ResourceManager.GetString("UngroupStatements", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
