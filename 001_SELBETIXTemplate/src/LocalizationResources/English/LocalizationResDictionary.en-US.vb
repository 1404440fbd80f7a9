' English language entry with culture en-US; its dictionary file name ends in
' English/LocalizationResDict_en_US.xaml.
Imports System.Globalization

Namespace LocalizationResources.English
    Public Class LocalizationResDict_en_US
        Inherits BaseLanguageCulture
        Public Overrides ReadOnly Property LocCulture() As CultureInfo
            Get
                Return CultureInfo.GetCultureInfo("en-US")
            End Get
        End Property
    End Class

End Namespace
