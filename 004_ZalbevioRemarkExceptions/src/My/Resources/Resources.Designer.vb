Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Exceptions.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property LabelAdmin() As String
            Get
                Return ResourceManager.GetString("LabelAdmin", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelUser() As String
            Get
                Return ResourceManager.GetString("LabelUser", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SystemInfo() As String
            Get
                Return ResourceManager.GetString("SystemInfo", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SupportTooltip() As String
            Get
                Return ResourceManager.GetString("SupportTooltip", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelMessageCursor() As String
            Get
                Return ResourceManager.GetString("LabelMessageCursor", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelLine() As String
            Get
                Return ResourceManager.GetString("LabelLine", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSource() As String
            Get
                Return ResourceManager.GetString("LabelSource", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelMethod() As String
            Get
                Return ResourceManager.GetString("LabelMethod", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDetailsTitle() As String
            Get
                Return ResourceManager.GetString("ExceptionDetailsTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SoftwareDetailsTitle() As String
            Get
                Return ResourceManager.GetString("SoftwareDetailsTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EnvironmentDetailsTitle() As String
            Get
                Return ResourceManager.GetString("EnvironmentDetailsTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InstalledFrameworkTitle() As String
            Get
                Return ResourceManager.GetString("InstalledFrameworkTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property InstalledAntivirusTitle() As String
            Get
                Return ResourceManager.GetString("InstalledAntivirusTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SerialNumberData() As String
            Get
                Return ResourceManager.GetString("SerialNumberData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AuthenticationCodeData() As String
            Get
                Return ResourceManager.GetString("AuthenticationCodeData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LicenseKeyData() As String
            Get
                Return ResourceManager.GetString("LicenseKeyData", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NoAntivirusDetected() As String
            Get
                Return ResourceManager.GetString("NoAntivirusDetected", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SupportPrompt() As String
            Get
                Return ResourceManager.GetString("SupportPrompt", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SupportPromptTitle() As String
            Get
                Return ResourceManager.GetString("SupportPromptTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property SupportSubject() As String
            Get
                Return ResourceManager.GetString("SupportSubject", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property EmailErrorTitle() As String
            Get
                Return ResourceManager.GetString("EmailErrorTitle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ClipboardErrorTitle() As String
            Get
                Return ResourceManager.GetString("ClipboardErrorTitle", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
