' Holds settings for the whole process: product identity, licensing values, theme, font and
' right-to-left layout. The prompt form and the exception handler read them. It also has helpers
' that apply the font and direction to a form and turn a window handle into a control.
Imports DevComponents.DotNetBar

Friend Module Methods

#Region "Declarations"
    Private _serialNumber As String = String.Empty
    Private _authenticationCode As String = String.Empty

    Public Property SerialNumber As String
        Get
            Return _serialNumber
        End Get
        Set(value As String)
            _serialNumber = value
        End Set
    End Property

    Public Property AuthenticationCode As String
        Get
            Return _authenticationCode
        End Get
        Set(value As String)
            ' Dashes are stripped, so "AB-CD" is stored as "ABCD"; setting Nothing throws because
            ' Replace is called on it.
            _authenticationCode = value.Replace("-", String.Empty)
        End Set
    End Property
#End Region

#Region "Private Properties"
    Friend Property ProductName As String = String.Empty
    Friend Property ProductVersion As String = String.Empty
    Friend Property ProductCode As String = String.Empty
    Friend Property isRTL As Boolean
    Friend Property FontName As String = "Segoe UI"
    Friend Property FontSize As String = 8.25

    Friend Property SerialPrefix As String = String.Empty
    Friend Property Theme As Zalbevio.Remark.Cloud.Licensing.Themes.VisualTheme = Zalbevio.Remark.Cloud.Licensing.Themes.VisualTheme.Metro 'metro
    Friend Property LicensingURL As String = "https://api.licensing-service.example/1/rla/"
#End Region

    Public Sub InitializeFormTextSettings(ByRef form As Form)
        If form Is Nothing Then Exit Sub

        ' Reads the settings at call time, so changing FontName or isRTL affects only forms set up
        ' afterwards.
        form.Font = New Font(FontName, FontSize)
        form.RightToLeft = If(isRTL, RightToLeft.Yes, RightToLeft.No)
    End Sub

    Friend Function GetMainForm(ByVal handle As Integer) As Control
        Try
            ' For an Integer, Nothing is 0, so handle 0 gives Nothing. A handle with no matching
            ' control here also gives Nothing, and so does any exception. Callers then show
            ' ownerless dialogs.
            Return If(handle = Nothing, Nothing, Control.FromHandle(New IntPtr(handle)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
