' Strongly typed access to the texts in Resources.resx, in the form of the Visual Basic
' resource designer.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager
        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Remark.TemplateInterop.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ExceptionCannotUpdateKey() As String
            Get
                Return ResourceManager.GetString("ExceptionCannotUpdateKey", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionInvalidArgument() As String
            Get
                Return ResourceManager.GetString("ExceptionInvalidArgument", resourceCulture)
            End Get
        End Property

    End Module

End Namespace
