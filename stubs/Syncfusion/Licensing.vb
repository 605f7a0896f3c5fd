' Stand-in for Syncfusion.Licensing, which is not to be had here: the key is kept; nothing checks it.
Namespace Syncfusion.Licensing
    Public Class SyncfusionLicenseProvider
        Public Shared Property RegisteredKey As String
        Public Shared Sub RegisterLicense(licenseKey As String)
            RegisteredKey = licenseKey
        End Sub
    End Class
End Namespace
