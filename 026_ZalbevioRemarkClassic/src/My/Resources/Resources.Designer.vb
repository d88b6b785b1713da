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
                    resourceMan = New Global.System.Resources.ResourceManager("Zalbevio.Remark.Classic.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property ExceptionDatawinDataError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinDataError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinDeviceError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinDeviceError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinDeviceImageError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinDeviceImageError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinDeviceOMRError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinDeviceOMRError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinDllNotFound() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinDllNotFound", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinStartScanError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinStartScanError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinTemplateError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinTemplateError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionDatawinTooManyPagesError() As String
            Get
                Return ResourceManager.GetString("ExceptionDatawinTooManyPagesError", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property ExceptionFunctionCallFailed() As String
            Get
                Return ResourceManager.GetString("ExceptionFunctionCallFailed", resourceCulture)
            End Get
        End Property

    End Module
End Namespace
