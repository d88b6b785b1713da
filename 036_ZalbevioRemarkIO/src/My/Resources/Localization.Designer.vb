Option Strict On
Option Explicit On

Imports System

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
    Friend Class Localization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zalbevio.Remark.IO.Localization", GetType(Localization).Assembly)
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
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property ERROR_OPEN_CASE() As String
            Get
                Return ResourceManager.GetString("ERROR_OPEN_CASE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_OPEN_FILECLOSE() As String
            Get
                Return ResourceManager.GetString("ERROR_OPEN_FILECLOSE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_OPEN_POINTER() As String
            Get
                Return ResourceManager.GetString("ERROR_OPEN_POINTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_OPEN_QUESTION() As String
            Get
                Return ResourceManager.GetString("ERROR_OPEN_QUESTION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_OPEN_TITLE() As String
            Get
                Return ResourceManager.GetString("ERROR_OPEN_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_OPEN_VARNAME() As String
            Get
                Return ResourceManager.GetString("ERROR_OPEN_VARNAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_ANSWERLABEL() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_ANSWERLABEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_APPEND() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_APPEND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_COMMITHEAD() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_COMMITHEAD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_DEFINEVAR() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_DEFINEVAR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_INVALIDVARNAME() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_INVALIDVARNAME", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_LABEL() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_LABEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_MISSINGVAL() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_MISSINGVAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_PRINTFORMAT() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_PRINTFORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_QUESTIONTEXT() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_QUESTIONTEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_TITLE() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_WRITE() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_WRITE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_WRITEDATA() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_WRITEDATA", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_WRITEFORMAT() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_WRITEFORMAT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_WRITEOPEN() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_WRITEOPEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_SAVE_WRITEROW() As String
            Get
                Return ResourceManager.GetString("ERROR_SAVE_WRITEROW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_VALIDATE_APPEND() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATE_APPEND", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_VALIDATE_FILEOPEN() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATE_FILEOPEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_VALIDATE_NUMRECORDS() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATE_NUMRECORDS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_VALIDATE_NUMVARS() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATE_NUMVARS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_VALIDATE_POINTER() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATE_POINTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ERROR_VALIDATE_VARINFO() As String
            Get
                Return ResourceManager.GetString("ERROR_VALIDATE_VARINFO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_BUFFER_SHORT_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_BUFFER_SHORT_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_CANNOT_FREE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_CANNOT_FREE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_CREATE_MULTIPLE_ERROR() As String
            Get
                Return ResourceManager.GetString("SPSS_CREATE_MULTIPLE_ERROR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DEW_NOFIRST_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DEW_NOFIRST_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DICT_COMMIT_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DICT_COMMIT_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DICT_EMPTY_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DICT_EMPTY_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DICT_NOTCOMMIT_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DICT_NOTCOMMIT_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DUP_MRSETNAME_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DUP_MRSETNAME_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DUP_VALUE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DUP_VALUE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_DUP_VAR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_DUP_VAR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_EXC_STRVALUE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_EXC_STRVALUE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_FILE_BADTEMP_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_FILE_BADTEMP_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_FILE_OERROR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_FILE_OERROR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_FILE_RERROR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_FILE_RERROR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_FILE_WERROR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_FILE_WERROR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_FITAB_FULL_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_FITAB_FULL_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INCOMPAT_APPEND_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INCOMPAT_APPEND_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INTERNAL_VLABS_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INTERNAL_VLABS_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_7SUBTYPE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_7SUBTYPE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_CASE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_CASE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_CASEWGT_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_CASEWGT_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_COMPSW_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_COMPSW_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_DATE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_DATE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_DATEINFO_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_DATEINFO_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_FILE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_FILE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_HANDLE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_HANDLE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_MEASURELEVEL_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_MEASURELEVEL_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_MISSFOR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_MISSFOR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_MRSETDEF_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_MRSETDEF_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_MRSETNAME_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_MRSETNAME_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_PRFOR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_PRFOR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_TIME_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_TIME_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_VARNAME_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_VARNAME_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_VARTYPE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_VARTYPE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_INVALID_WRFOR_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_INVALID_WRFOR_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_NO_MEMORY_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_NO_MEMORY_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_NO_TYPE2_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_NO_TYPE2_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_NO_TYPE999_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_NO_TYPE999_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_NO_VARIABLES_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_NO_VARIABLES_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_NUME_EXP_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_NUME_EXP_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_OPEN_RDMODE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_OPEN_RDMODE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_OPEN_WRMODE_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_OPEN_WRMODE_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_SHORTSTR_EXP_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_SHORTSTR_EXP_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_STR_EXP_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_STR_EXP_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SPSS_VAR_NOTFOUND_DESC() As String
            Get
                Return ResourceManager.GetString("SPSS_VAR_NOTFOUND_DESC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WARNING_FILE_OPEN_TITLE() As String
            Get
                Return ResourceManager.GetString("WARNING_FILE_OPEN_TITLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WARNING_NO_BUTTON() As String
            Get
                Return ResourceManager.GetString("WARNING_NO_BUTTON", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WARNING_UNMATCHED_TEMPLATES() As String
            Get
                Return ResourceManager.GetString("WARNING_UNMATCHED_TEMPLATES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WARNING_YES_BUTTON() As String
            Get
                Return ResourceManager.GetString("WARNING_YES_BUTTON", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
