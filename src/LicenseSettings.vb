''' <summary>
''' Where the add-in keeps its trial and license state, and where it sends purchase requests and keys.
''' </summary>
Public Module LicenseSettings
    Public Const sSupportEmailAddress As String = "info@vendor.example"
    Public Const sLicenseRegistyFolder As String = "HKEY_CURRENT_USER\Software\Delegator"
    Public Const sInstallTimestampRegistyKeyName As String = "InstallTimestamp"
    Public Const sLicenseRegistyKeyName As String = "License"
    ''' <summary>The vendor's validation server, unless DELEGATOR_LICENSE_URI names another.</summary>
    Public ReadOnly sLicenseValidationUri As String = If(Environment.GetEnvironmentVariable("DELEGATOR_LICENSE_URI"), "https://vendor.example/license")
End Module
