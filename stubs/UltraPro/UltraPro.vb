' Stand-in for UltraPro, the wrapper over the Sentinel UltraPro hardware key (USB dongle) that
' 025's Sentinel module calls. No device and no driver are here: the stand-in opens its packet
' and then finds no key, so every licence and query call fails and no challenge is answered.
Public Class UltraPro
    Implements IDisposable

    ' Any non-zero status is a failure to the caller.
    Private Const NoKeyFound As Integer = 3

    Public Function SFNTsntlInitialize() As Integer
        Return 0
    End Function

    Public Function SFNTsntlSetContactServer(ByVal serverName As String) As Integer
        Return 0
    End Function

    Public Function SFNTsntlGetLicense(ByVal developerID As Integer, ByVal designID As Integer, ByVal toolkitCellAddress As Integer) As Integer
        Return NoKeyFound
    End Function

    Public Function SFNTsntlQueryLicenseSimple(ByVal toolkitCellAddress As Integer, ByVal query() As Byte, ByVal response() As Byte, ByRef response32 As Long, ByVal length As Short) As Integer
        Return NoKeyFound
    End Function

    Public Function SFNTsntlReleaseLicense(ByVal cellAddress As Integer, ByVal numUserLic As Integer) As Integer
        Return NoKeyFound
    End Function

    Public Function SFNTsntlCleanup() As Integer
        Return 0
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
