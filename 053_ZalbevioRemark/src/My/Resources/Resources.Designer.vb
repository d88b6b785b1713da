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
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ExceptionCannotUpdateKey() As String
            Get
                Return ResourceManager.GetString("ExceptionCannotUpdateKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCorruptTemplatePagesCollection() As String
            Get
                Return ResourceManager.GetString("ExceptionCorruptTemplatePagesCollection", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCreateTempDirectory() As String
            Get
                Return ResourceManager.GetString("ExceptionCreateTempDirectory", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDuplicateTriggerReferencesWhenMergingForAnalysis() As String
            Get
                Return ResourceManager.GetString("ExceptionDuplicateTriggerReferencesWhenMergingForAnalysis", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldInvalid() As String
            Get
                Return ResourceManager.GetString("ExceptionFieldInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingQuestion() As String
            Get
                Return ResourceManager.GetString("ExceptionFieldMissingQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldRegistrationFailed() As String
            Get
                Return ResourceManager.GetString("ExceptionFieldRegistrationFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldRegistrationFailedNoImage() As String
            Get
                Return ResourceManager.GetString("ExceptionFieldRegistrationFailedNoImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFormInvalid() As String
            Get
                Return ResourceManager.GetString("ExceptionFormInvalid", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageImportLoadFailed() As String
            Get
                Return ResourceManager.GetString("ExceptionImageImportLoadFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageImportPageNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionImageImportPageNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageImportSaveFailed() As String
            Get
                Return ResourceManager.GetString("ExceptionImageImportSaveFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionIncompatibleTemplate() As String
            Get
                Return ResourceManager.GetString("ExceptionIncompatibleTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidArgument() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidArgument", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidCoordinate() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidCoordinate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFieldIndex() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFieldIndex", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFieldLinkOrder() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFieldLinkOrder", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDDifferent() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFormIDDifferent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDInconsistent() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFormIDInconsistent", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDMissingFormIDFirstPage() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFormIDMissingFormIDFirstPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDMultiple() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFormIDMultiple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormNoPages() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidFormNoPages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkBooleanFieldType() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkBooleanFieldType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkDataType() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkDataType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkFieldReadState() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkFieldReadState", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkFieldType() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkFieldType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkGroup() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkGroup", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkQuestionCount() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkQuestionCount", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkRecognitionType() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidLinkRecognitionType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidListOfFields() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidListOfFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidNumberOfBubbles() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidNumberOfBubbles", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPageIDDuplicates() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidPageIDDuplicates", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPageIDMissing() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidPageIDMissing", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPageIDMultiple() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidPageIDMultiple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidQuestion() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRecognitionType() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRecognitionType", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDHeaderPages() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRespondentIDHeaderPages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDHidden() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRespondentIDHidden", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDInvalidPageID() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRespondentIDInvalidPageID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDMissingPageBased() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRespondentIDMissingPageBased", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDMissingSheetBased() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRespondentIDMissingSheetBased", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDMultiple() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidRespondentIDMultiple", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidTemplatePageImage() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidTemplatePageImage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeDifferentSizes() As String
            Get
                Return ResourceManager.GetString("ExceptionMergeDifferentSizes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeDifferentTemplateTypes() As String
            Get
                Return ResourceManager.GetString("ExceptionMergeDifferentTemplateTypes", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeInvalidRespondentID() As String
            Get
                Return ResourceManager.GetString("ExceptionMergeInvalidRespondentID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeMissingPageID() As String
            Get
                Return ResourceManager.GetString("ExceptionMergeMissingPageID", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingAnswers() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingAnswers", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingBaseTemplate() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingBaseTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingField() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingField", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingFields() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingHeaderTemplate() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingHeaderTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingPage() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingPage", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingPages() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingPages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingQuestion() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingQuestion", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingQuestions() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingQuestions", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTemplateFields() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTemplateFields", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTemplateItems() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTemplateItems", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTemplatePages() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTemplatePages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNotAuthenticated() As String
            Get
                Return ResourceManager.GetString("ExceptionNotAuthenticated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPageMissingPages() As String
            Get
                Return ResourceManager.GetString("ExceptionPageMissingPages", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPageMissingTemplate() As String
            Get
                Return ResourceManager.GetString("ExceptionPageMissingTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateDoesNotExist() As String
            Get
                Return ResourceManager.GetString("ExceptionTemplateDoesNotExist", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateFailedAuthentication() As String
            Get
                Return ResourceManager.GetString("ExceptionTemplateFailedAuthentication", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateIsReadOnly() As String
            Get
                Return ResourceManager.GetString("ExceptionTemplateIsReadOnly", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTriggerCircularDependencies() As String
            Get
                Return ResourceManager.GetString("ExceptionTriggerCircularDependencies", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionUnsupportedTemplate() As String
            Get
                Return ResourceManager.GetString("ExceptionUnsupportedTemplate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelAuthenticated() As String
            Get
                Return ResourceManager.GetString("LabelAuthenticated", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelAuthenticationFailed() As String
            Get
                Return ResourceManager.GetString("LabelAuthenticationFailed", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelNotAuthenticated() As String
            Get
                Return ResourceManager.GetString("LabelNotAuthenticated", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
