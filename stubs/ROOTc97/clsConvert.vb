' Stand-in for the VB6 COM converter of old-format templates, created by its ProgId
' "ROOTc97.clsConvert". The old template format and its converter are not in the repository, so
' every template is reported as current (IsOldTemplate is False), which the caller turns into its
' "invalid or corrupt" error, and ConvertTemplate converts nothing.
Imports System.Runtime.InteropServices

Namespace ROOTc97

    <ComVisible(True), ProgId("ROOTc97.clsConvert")>
    Public Class clsConvert

        Public Function IsOldTemplate(ByVal templateFile As String) As Boolean
            Return False
        End Function

        Public Sub ConvertTemplate(ByVal templateFile As String, ByVal options As Object)
            Throw New NotSupportedException("Old-format templates can't be converted: the converter is not here.")
        End Sub

    End Class

End Namespace
