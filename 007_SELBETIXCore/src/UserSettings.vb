' Reads two license feature flags once, at construction, into RegisterVersion and DeLuxeVersion.
' Both stay False when startup validation fails, and the setters can change them afterwards.
Imports SELBETIX.Core.QLM

Public Class UserSettings

    Private f_RegisterVersion As Boolean
    Private f_DeLuxeVersion As Boolean

    Public Property RegisterVersion() As Boolean
        Get
            Return f_RegisterVersion
        End Get
        Set(ByVal value As Boolean)
            f_RegisterVersion = value
        End Set
    End Property

    Public Property DeLuxeVersion() As Boolean
        Get
            Return f_DeLuxeVersion
        End Get
        Set(ByVal value As Boolean)
            f_DeLuxeVersion = value
        End Set
    End Property

    Public Sub New()
        ' Validate the license and check if the required features are enabled. 
        Dim validator As LicenseValidator = New LicenseValidator()
        Dim triedOnce As Boolean = False
        Dim errorMsg As String = String.Empty
        Dim licenseKey As String = String.Empty

        ' Validation starts with an empty key, triedOnce False and an empty error text. Only on
        ' success are feature 0 and feature 1 queried, each with a second argument of 1.
        If (validator.ValidateLicenseAtStartup(licenseKey, triedOnce, errorMsg)) Then
            f_RegisterVersion = validator.QlmLicense.IsFeatureEnabledEx(0, 1)
            f_DeLuxeVersion = validator.QlmLicense.IsFeatureEnabledEx(1, 1)
        End If

        validator = Nothing
    End Sub
End Class
