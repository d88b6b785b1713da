''' <summary>
''' Pairs the host application's assembly information with its license values for the exception
''' dialog.
''' </summary>
Public Class ConsumerDetails
   Public Property AssemblyInfo As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
   Public Property SoftwareLicense As SoftwareLicense
End Class
