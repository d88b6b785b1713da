Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("DravaVan.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property BlankTestVersionToolTip() As String
            Get
                Return ResourceManager.GetString("BlankTestVersionToolTip", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataDialogOptionalGroupTitle() As String
            Get
                Return ResourceManager.GetString("DataDialogOptionalGroupTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataDialogRequiredGroupTitle() As String
            Get
                Return ResourceManager.GetString("DataDialogRequiredGroupTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ExceptionMessage() As String
            Get
                Return ResourceManager.GetString("ExceptionMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InvalidTemplateWarning() As String
            Get
                Return ResourceManager.GetString("InvalidTemplateWarning", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property InvalidTestVersionMessage() As String
            Get
                Return ResourceManager.GetString("InvalidTestVersionMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MissingTestVersionMessage() As String
            Get
                Return ResourceManager.GetString("MissingTestVersionMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoTestVersionsSetText() As String
            Get
                Return ResourceManager.GetString("NoTestVersionsSetText", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ResultMessageBoxTitle() As String
            Get
                Return ResourceManager.GetString("ResultMessageBoxTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property StudentMissingIDMessage() As String
            Get
                Return ResourceManager.GetString("StudentMissingIDMessage", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property TemplateLoadFailed() As String
            Get
                Return ResourceManager.GetString("TemplateLoadFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property WarningMessageSource() As String
            Get
                Return ResourceManager.GetString("WarningMessageSource", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
