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
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Image.Resources", GetType(Resources).Assembly)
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
        
        '''<summary>
        '''  Looks up a localized string similar to The image engine has not been authenticated.
        '''</summary>
        Friend ReadOnly Property ExceptionEngineNotAuthenticated() As String
            Get
                Return ResourceManager.GetString("ExceptionEngineNotAuthenticated", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Images cannot be saved in this format.
        '''</summary>
        Friend ReadOnly Property ExceptionFormatNotSupportedForSaving() As String
            Get
                Return ResourceManager.GetString("ExceptionFormatNotSupportedForSaving", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The serial number must be 8 characters long and the authentication code 32 characters long.
        '''</summary>
        Friend ReadOnly Property ExceptionInvalidCredentials() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidCredentials", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The page index is out of range.
        '''</summary>
        Friend ReadOnly Property ExceptionInvalidPageIndex() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidPageIndex", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The value must be from -1 to 255.
        '''</summary>
        Friend ReadOnly Property ExceptionInvalidProperyValue() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidProperyValue", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No image is loaded.
        '''</summary>
        Friend ReadOnly Property ExceptionNoImageLoaded() As String
            Get
                Return ResourceManager.GetString("ExceptionNoImageLoaded", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The image is not black and white (1 bit per pixel).
        '''</summary>
        Friend ReadOnly Property ExceptionNotBlackAndWhite() As String
            Get
                Return ResourceManager.GetString("ExceptionNotBlackAndWhite", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to This binarization type cannot be used here.
        '''</summary>
        Friend ReadOnly Property ExceptionUnsupportedFilterType() As String
            Get
                Return ResourceManager.GetString("ExceptionUnsupportedFilterType", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The image format is not supported.
        '''</summary>
        Friend ReadOnly Property ExceptionUnsupportedImageFormat() As String
            Get
                Return ResourceManager.GetString("ExceptionUnsupportedImageFormat", resourceCulture)
            End Get
        End Property
        
    End Module
End Namespace
