' Stand-in for Syncfusion.Licensing: the spreadsheet library's own key registration.
' The library is not served; this stand-in has no key to check, so it accepts the call.
Namespace Syncfusion.Licensing

    Public NotInheritable Class SyncfusionLicenseProvider
        Public Shared Sub RegisterLicense(licenseKey As String)
        End Sub
    End Class

End Namespace
