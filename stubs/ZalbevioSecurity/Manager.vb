' Stand-in for the suite's licence library, Zalbevio.Remark.Security.Manager (older parts call it
' Zalbevio.Security.Manager). The library is not in the repository. This stand-in holds only the
' members the parts call, and it refuses every product key, serial number and authentication code:
' no licence is ever granted, no feature is ever on.
Namespace Zalbevio.Remark.Security

    Public Class Manager

        ' Licensed features the callers ask about (011, 023, 046).
        Public Enum Features
            SoftwareActivation
            DesktopOfflineActivation
            DisableOnlineActivation
        End Enum

        Private Const RefusedStatus As String = "Invalid serial number or authentication code."

        Private _Status As String = String.Empty

        ' Always False: the stand-in has no licence data to check the serial and code against.
        Public Function Authenticate(ByVal productKey As String, ByVal serialNumber As String, ByVal authenticationCode As String) As Boolean
            _Status = RefusedStatus
            Return False
        End Function

        Public ReadOnly Property Status As String
            Get
                Return _Status
            End Get
        End Property

        ' Refused credentials are not an expired licence.
        Public ReadOnly Property Expired As Boolean
            Get
                Return False
            End Get
        End Property

        ' No licence, so no expiration date: Date.MinValue.
        Public ReadOnly Property ExpirationDate As Date
            Get
                Return Date.MinValue
            End Get
        End Property

        Public Function Feature(ByVal item As Features) As Boolean
            Return False
        End Function

        ' Imported by 011's Progress form; none of its members are called.
        Public NotInheritable Class FileManagement
        End Class

        Public NotInheritable Class SoftwareAuthentication
            Public Shared Function CheckAuthentication(ByVal productCode As String, ByVal serialNumber As String, ByVal authenticationCode As String) As Boolean
                Return New Manager().Authenticate(productCode, serialNumber, authenticationCode)
            End Function
        End Class

    End Class

End Namespace

' The older name of the same library.
Namespace Zalbevio.Security
    Public Class Manager
        Inherits Zalbevio.Remark.Security.Manager
    End Class
End Namespace
