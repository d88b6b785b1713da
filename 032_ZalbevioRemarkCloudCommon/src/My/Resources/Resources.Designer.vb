Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "15.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Public Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Public ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Cloud.Common.Resources", GetType(Resources).Assembly)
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
        Public Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to BARCODE.
        '''</summary>
        Public ReadOnly Property BarcodeFieldName() As String
            Get
                Return ResourceManager.GetString("BarcodeFieldName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to FORM ID:.
        '''</summary>
        Public ReadOnly Property FormIDTrackerLabel() As String
            Get
                Return ResourceManager.GetString("FormIDTrackerLabel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to FORMCODE.
        '''</summary>
        Public ReadOnly Property FormIDTrackerValue() As String
            Get
                Return ResourceManager.GetString("FormIDTrackerValue", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to IMAGE.
        '''</summary>
        Public ReadOnly Property ImageFieldName() As String
            Get
                Return ResourceManager.GetString("ImageFieldName", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to TICKET:.
        '''</summary>
        Public ReadOnly Property PacketIDLabel() As String
            Get
                Return ResourceManager.GetString("PacketIDLabel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to PAGE ID:.
        '''</summary>
        Public ReadOnly Property PageIDTrackerLabel() As String
            Get
                Return ResourceManager.GetString("PageIDTrackerLabel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to RESPONDENT ID:.
        '''</summary>
        Public ReadOnly Property RespondentIDTrackerLabel() As String
            Get
                Return ResourceManager.GetString("RespondentIDTrackerLabel", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to FULL NAME:.
        '''</summary>
        Public ReadOnly Property RespondentNameLabel() As String
            Get
                Return ResourceManager.GetString("RespondentNameLabel", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
