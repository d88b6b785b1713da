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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("NormeRa.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to The starting data column of a codebook entry has not been set..
        '''</summary>
        Friend ReadOnly Property DataColumnNotInitializedError() As String
            Get
                Return ResourceManager.GetString("DataColumnNotInitializedError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to A value is longer than the width of its column in the codebook..
        '''</summary>
        Friend ReadOnly Property DataOverflowError() As String
            Get
                Return ResourceManager.GetString("DataOverflowError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The column has a data type that cannot be saved. Only text and numeric columns are supported..
        '''</summary>
        Friend ReadOnly Property DataTypeError() As String
            Get
                Return ResourceManager.GetString("DataTypeError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to A question name cannot start with a digit, or with the letter V followed by a digit..
        '''</summary>
        Friend ReadOnly Property QuestionNameError() As String
            Get
                Return ResourceManager.GetString("QuestionNameError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Template Mismatch.
        '''</summary>
        Friend ReadOnly Property TemplateMismatchError() As String
            Get
                Return ResourceManager.GetString("TemplateMismatchError", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The codebook does not match the current template. The field names, data types and number of columns must be the same..
        '''</summary>
        Friend ReadOnly Property TemplateMismatchErrorDescription() As String
            Get
                Return ResourceManager.GetString("TemplateMismatchErrorDescription", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
