Imports System.Windows

''' <summary>
''' Localized messages. The language manager merges the current language dictionary into the
''' application resources, so keys are looked up there.
''' </summary>
Public NotInheritable Class MessageHelper

    Public Shared Property LanguageManager As Dralarel.Wpf.Localization.LanguageManager

    ''' <summary>
    ''' Returns Nothing when the key is not in the application resources.
    ''' </summary>
    Public Shared Function GetLocalizationValue(ByVal key As String) As Object
        Return Application.Current.TryFindResource(key)
    End Function

    Public Shared Function ShowQuestionOKCancelMessage(ByVal message As String) As MessageBoxResult
        Return MessageBox.Show(message, String.Empty, MessageBoxButton.OKCancel, MessageBoxImage.Question)
    End Function

End Class
