''' <summary>
''' Exposes the hardware license key check as an instance method.
''' </summary>
Public Class HardwareKey

  Public Function Locate() As Boolean
    Return SentinelUltraProProtect()
  End Function

End Class
