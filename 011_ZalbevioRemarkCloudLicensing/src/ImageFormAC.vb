' Gives a Windows Forms form a frame shadow. When desktop composition is on, each non-client paint
' asks the Desktop Window Manager to extend the frame into the client area. Otherwise the window
' class gets the drop-shadow style. The composition check runs once, in the constructor, and its
' result drives both CreateParams and WndProc.
Imports System.Runtime.InteropServices
Public Class WIN32APIConstants
    Public Const CS_DROPSHADOW As Integer = &H20000
    Public Const WM_NCPAINT As Integer = &H85
End Class

Public Class WIN32APIMethods

    <DllImport("dwmapi.dll")>
    Public Shared Function DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef pMarInset As AeroMargins) As Integer
    End Function
    <DllImport("dwmapi.dll")>
    Public Shared Function DwmSetWindowAttribute(ByVal hwnd As IntPtr, ByVal attr As Integer, ByRef attrValue As Integer, ByVal attrSize As Integer) As Integer
    End Function
    <DllImport("dwmapi.dll")>
    Public Shared Function DwmIsCompositionEnabled(ByRef pfEnabled As Integer) As Integer
    End Function
End Class

Public Class AeroForm
    Inherits System.Windows.Forms.Form

    Private isAeroEnabled As Boolean

    Public Sub New()
        Me.isAeroEnabled = IsAeroSupported()
    End Sub

    Protected Overrides ReadOnly Property CreateParams() As System.Windows.Forms.CreateParams
        Get
            Dim cp As CreateParams = MyBase.CreateParams
            If Not Me.isAeroEnabled Then
                ' Without composition, the shadow comes from the window class style instead of the
                ' DWM frame.
                cp.ClassStyle = cp.ClassStyle Or Win32APIConstants.CS_DROPSHADOW
            End If
            Return cp
        End Get
    End Property

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Try
            Select Case m.Msg
                Case Win32APIConstants.WM_NCPAINT
                    If Me.isAeroEnabled Then
                        Dim v As Integer = 2
                        Win32APIMethods.DwmSetWindowAttribute(Me.Handle, 2, v, 4)
                        Dim margins As AeroMargins = New AeroMargins
                        ' Margins of 1 on the bottom, left and right and 0 on the top extend the
                        ' frame one pixel into the client area on three sides.
                        margins.bottom = 1
                        margins.left = 1
                        margins.right = 1
                        margins.top = 0
                        Win32APIMethods.DwmExtendFrameIntoClientArea(Me.Handle, margins)
                    End If
            End Select
        Finally
            ' Placing this in Finally makes the base handler run even if a DWM call throws, so
            ' normal message handling still happens.
            MyBase.WndProc(m)
        End Try
    End Sub

    Private Function IsAeroSupported() As Boolean
        Try
            ' Desktop Window Manager calls exist only from major version 6; older systems return
            ' False without calling into dwmapi.
            If Environment.OSVersion.Version.Major >= 6 Then
                Dim enabled As Integer = 0
                Win32APIMethods.DwmIsCompositionEnabled(enabled)
                ' Composition counts as on only when the out value is 1; the initial 0 means off.
                Return (enabled = 1)
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

End Class
