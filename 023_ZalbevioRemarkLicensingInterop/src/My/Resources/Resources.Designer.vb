Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.LicensingInterop.Resources", GetType(Resources).Assembly)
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
        
        Friend ReadOnly Property ExceptionAuthenticationGenericFailure() As String
            Get
                Return ResourceManager.GetString("ExceptionAuthenticationGenericFailure", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LabelMissingReference() As String
            Get
                Return ResourceManager.GetString("LabelMissingReference", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptInMiddleOfWorking() As String
            Get
                Return ResourceManager.GetString("PromptInMiddleOfWorking", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptInvalidLicense() As String
            Get
                Return ResourceManager.GetString("PromptInvalidLicense", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptMessageNoNotifications() As String
            Get
                Return ResourceManager.GetString("PromptMessageNoNotifications", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptMessageNoUpdates() As String
            Get
                Return ResourceManager.GetString("PromptMessageNoUpdates", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptMessageSuccessfulDownload() As String
            Get
                Return ResourceManager.GetString("PromptMessageSuccessfulDownload", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptMissingHardwareKey() As String
            Get
                Return ResourceManager.GetString("PromptMissingHardwareKey", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptRegistrationExpired() As String
            Get
                Return ResourceManager.GetString("PromptRegistrationExpired", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptResponseInstallLater() As String
            Get
                Return ResourceManager.GetString("PromptResponseInstallLater", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptResponseInstallNow() As String
            Get
                Return ResourceManager.GetString("PromptResponseInstallNow", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptSoftwareDownloadFailed() As String
            Get
                Return ResourceManager.GetString("PromptSoftwareDownloadFailed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptTitleDownloadComplete() As String
            Get
                Return ResourceManager.GetString("PromptTitleDownloadComplete", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptTitleInstallDelayed() As String
            Get
                Return ResourceManager.GetString("PromptTitleInstallDelayed", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptTitleNotifications() As String
            Get
                Return ResourceManager.GetString("PromptTitleNotifications", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptTitleSoftwareUpdate() As String
            Get
                Return ResourceManager.GetString("PromptTitleSoftwareUpdate", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property PromptUpdateRegistrationSubtitle() As String
            Get
                Return ResourceManager.GetString("PromptUpdateRegistrationSubtitle", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
