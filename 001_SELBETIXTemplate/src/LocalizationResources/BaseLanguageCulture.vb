' Maps a CultureInfo onto the BaseLanguage contract. Subclasses supply only LocCulture, and the
' language code and display name are read from it. The dictionary file path comes from the
' concrete subclass's namespace and class name.
Imports System.Reflection
Imports Dralarel.Wpf.Localization
Imports System.Globalization

Namespace LocalizationResources
    Public MustInherit Class BaseLanguageCulture
        Inherits BaseLanguage
        Public MustOverride ReadOnly Property LocCulture() As CultureInfo
        Public Sub New()
        End Sub
        Protected Overrides Function GetPluginAssembly() As System.Reflection.Assembly
            Return Assembly.GetExecutingAssembly
        End Function
        Public Overrides ReadOnly Property LanguageCode() As String
            Get
                Return LocCulture.Name
            End Get
        End Property
        Public Overrides ReadOnly Property LanguageName() As String
            Get
                Return LocCulture.DisplayName
            End Get
        End Property
        Protected Overrides ReadOnly Property LanguageResourceDictionaryFileName() As String
            Get
                Dim ns = Me.GetType().Namespace
                Dim ln = Me.GetType().Name
                ' Drops the assembly's simple name plus its dot from the namespace, turns dots
                ' into slashes and appends the class name. For example,
                ' "App.LocalizationResources.Russian" in assembly "App" gives
                ' "LocalizationResources/Russian/LocalizationResDict_ru_Ru.xaml".
                Return ns.Remove(0, Me.GetType().Assembly.FullName.Split(","c)(0).Length + 1).Replace(".", "/") + "/" + ln + ".xaml"
            End Get
        End Property
    End Class
End Namespace
