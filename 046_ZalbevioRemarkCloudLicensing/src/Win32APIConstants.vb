''' <summary>
''' Holds a window-class drop-shadow style and the non-client paint message code.
''' </summary>
Public Class WIN32APIConstants

    Public Const CS_DROPSHADOW As Int32 = &H20000
    Public Const WM_NCPAINT As Int32 = &H85

End Class
