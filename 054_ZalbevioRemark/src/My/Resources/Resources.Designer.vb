Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager(DebugDetection.EmbeddedStringTable.ReadString(4), GetType(Resources).Assembly)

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

        Friend ReadOnly Property ExceptionCorruptTemplatePagesCollection() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(51), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionCreateTempDirectory() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(130), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldInvalid() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(187), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingAutoDetect() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(230), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingFields() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(293), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingPage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(348), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingPages() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(399), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingQuestion() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(452), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldMissingTemplate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(511), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldRegistrationFailed() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(570), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFieldRegistrationFailedNoImage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(635), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFormInvalid() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(714), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageEngineAuthenticationFailure() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(755), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageImportLoadFailed() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(838), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageImportPageNotFound() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(899), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageImportSaveFailed() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(964), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionImageLoadFailed() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1025), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidCoordinate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1074), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFieldIndex() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1127), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFieldLinkOrder() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1180), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFieldType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1241), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDDifferent() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1292), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDInconsistent() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1355), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDMissingFormIDFirstPage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1424), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormIDMultiple() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1513), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidFormNoPages() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1574), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkBooleanFieldType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1629), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkDataType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1702), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkFieldReadState() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1759), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkFieldType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1828), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkGroup() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1887), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkQuestionCount() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(1938), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidLinkRecognitionType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2005), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidListOfFields() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2076), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidNumberOfBubbles() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2133), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2196), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPageIDDuplicates() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2237), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPageIDMissing() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2302), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidPageIDMultiple() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2361), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidQuestion() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2422), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRecognitionType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2471), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDHeaderPages() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2534), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDHidden() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2613), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDInvalidPageID() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2682), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDMissingPageBased() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2765), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDMissingSheetBased() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2854), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidRespondentIDMultiple() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(2945), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidTemplatePageImage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3018), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidTemplateType() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3085), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeDifferentSizes() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3142), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeDifferentTemplateTypes() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3199), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeInvalidRespondentID() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3272), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMergeMissingPageID() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3339), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingBaseTemplate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3394), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionMissingHeaderTemplate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3451), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNotAuthenticated() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3512), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTemplateFields() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3563), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTemplateItems() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3614), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionNoTemplatePages() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3663), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPageMissingImage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3712), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPageMissingPages() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3763), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionPageMissingTemplate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3814), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionInvalid() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3871), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMissingField() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3920), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMissingFields() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(3979), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMissingPage() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4040), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMissingPages() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4097), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMissingQuestions() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4156), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionMissingTemplate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4223), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionQuestionsMissingField() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4288), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateDoesNotExist() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4349), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateFailedAuthentication() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4408), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateFailedCRCCheck() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4483), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateInvalidByteCount() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4546), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionTemplateIsReadOnly() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4613), resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionUnsupportedTemplate() As String
            Get
                Return ResourceManager.GetString(DebugDetection.EmbeddedStringTable.ReadString(4668), resourceCulture)
            End Get
        End Property
    End Module
End Namespace
