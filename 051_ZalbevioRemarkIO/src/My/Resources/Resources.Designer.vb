Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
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
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.IO.Resources", GetType(Resources).Assembly)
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
        '''  Looks up a localized string similar to Cannot find Data worksheet information for {0}..
        '''</summary>
        Friend ReadOnly Property ExceptionDataNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionDataNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find Fields worksheet information for {0}..
        '''</summary>
        Friend ReadOnly Property ExceptionFieldsNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionFieldsNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find the Excel workbook {0}..
        '''</summary>
        Friend ReadOnly Property ExceptionFileNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionFileNotFound", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to [TOTVS Save].
        '''</summary>
        Friend ReadOnly Property ExceptionLocation() As String
            Get
                Return ResourceManager.GetString("ExceptionLocation", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Message: {0}.
        '''</summary>
        Friend ReadOnly Property ExceptionMessage() As String
            Get
                Return ResourceManager.GetString("ExceptionMessage", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to The following Fields in the Fields worksheet of the file {1} were missing required columns of information:
        '''
        '''{0}.
        '''</summary>
        Friend ReadOnly Property ExceptionMissingFields() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingFields", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Missing Required Fields Information.
        '''</summary>
        Friend ReadOnly Property ExceptionMissingFieldsTitle() As String
            Get
                Return ResourceManager.GetString("ExceptionMissingFieldsTitle", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to No Fields with a Target Field have been specified. Please specify at least one Field to include in the TOTVS file..
        '''</summary>
        Friend ReadOnly Property ExceptionNoTargetFields() As String
            Get
                Return ResourceManager.GetString("ExceptionNoTargetFields", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string similar to Cannot find the worksheet {1} in the Excel workbook {0}..
        '''</summary>
        Friend ReadOnly Property ExceptionSheetNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionSheetNotFound", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
