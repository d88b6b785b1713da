' Holds the process-wide authentication result. Authenticate asks a Security.Manager to check a
' serial number and code, then stores its outcome and status text in module fields. The read-only
' properties return those values until the next call.
Imports Zalbevio.Remark.Security

Public Module basPublic
    Friend bIsAuthenticated As Boolean
    Friend sAuthenticationStatus As String = "Not authenticated."

    Public ReadOnly Property IsAuthenticated As Boolean
        Get
            Return bIsAuthenticated
        End Get
    End Property

    Public ReadOnly Property AuthenticationStatus As String
        Get
            Return sAuthenticationStatus
        End Get
    End Property

    Public Function Authenticate(ByVal sSerialNumber As String, ByVal sAuthenticationCode As String) As Boolean
        Dim oAuthenticationManager As New Security.Manager
        bIsAuthenticated = oAuthenticationManager.Authenticate("YOUR_PRODUCT_KEY", sSerialNumber, sAuthenticationCode)
        sAuthenticationStatus = oAuthenticationManager.Status
        Return bIsAuthenticated
    End Function

End Module
