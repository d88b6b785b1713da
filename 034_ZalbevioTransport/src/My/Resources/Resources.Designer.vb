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
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Transport.Resources", GetType(Resources).Assembly)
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

        Friend ReadOnly Property LabelCancel() As String
            Get
                Return ResourceManager.GetString("LabelCancel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSelect() As String
            Get
                Return ResourceManager.GetString("LabelSelect", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelSave() As String
            Get
                Return ResourceManager.GetString("LabelSave", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property LabelUpdate() As String
            Get
                Return ResourceManager.GetString("LabelUpdate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitlePreview() As String
            Get
                Return ResourceManager.GetString("TitlePreview", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property TitleSmtpError() As String
            Get
                Return ResourceManager.GetString("TitleSmtpError", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
