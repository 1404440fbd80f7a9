Imports SELBETIX.Core
Imports SELBETIX.Core.QLM
Imports Xunit

Public Class UserSettingsTests

    <Fact>
    Public Sub NewUserSettingsIsUnregisteredAndNotDeLuxe()
        ' A fresh UserSettings defaults to unregistered and not DeLuxe.
        Dim settings As New UserSettings()

        Assert.False(settings.RegisterVersion)
        Assert.False(settings.DeLuxeVersion)
    End Sub

    <Fact>
    Public Sub AGivenKeyThatTheServerRefusesDoesNotValidate()
        Dim validator As New LicenseValidator()
        ' Starts True so the final assert shows ValidateLicense writes False to needsActivation
        ' when it refuses the key.
        Dim needsActivation As Boolean = True
        Dim errorMsg As String = String.Empty

        Assert.False(validator.ValidateLicense("ABCD-1234", String.Empty, String.Empty, needsActivation, errorMsg))
        Assert.False(needsActivation)
    End Sub

End Class
