' Default language entry whose culture is fixed to en-US, so its code is "en-US".
Imports System.Globalization

Namespace LocalizationResources.Default
    Public Class LocalizationResDict
        Inherits BaseLanguageCulture
        Public Overrides ReadOnly Property LocCulture() As CultureInfo
            Get
                Return CultureInfo.GetCultureInfo("en-US")
            End Get
        End Property
    End Class

End Namespace
