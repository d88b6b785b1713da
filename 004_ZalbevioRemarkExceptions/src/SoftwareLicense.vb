''' <summary>
''' Holds a serial number and authentication code, both empty strings by default.
''' </summary>
Public Class SoftwareLicense
   Public Property SerialNumber As String = String.Empty
   Public Property AuthenticationCode As String = String.Empty
End Class
