' Russian language entry; GetCultureInfo ignores case, so "ru-Ru" resolves and LanguageCode
' returns "ru-RU".
Imports System.Globalization

Namespace LocalizationResources.Russian
    Public Class LocalizationResDict_ru_Ru
        Inherits BaseLanguageCulture
        Public Overrides ReadOnly Property LocCulture() As CultureInfo
            Get
                Return CultureInfo.GetCultureInfo("ru-Ru")
            End Get
        End Property
    End Class

End Namespace
