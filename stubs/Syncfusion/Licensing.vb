' Stand-in for Syncfusion.Licensing, which is not to be had here: the key is taken; nothing checks it.
Namespace Syncfusion.Licensing
    Public Class SyncfusionLicenseProvider
        Public Shared Sub RegisterLicense(licenseKey As String)
        End Sub
    End Class
End Namespace
