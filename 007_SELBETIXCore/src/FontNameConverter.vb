' Maps between a FontFamily and its name for WPF bindings, falling back to Arial in both
' directions, and acts as its own markup extension by returning itself from ProvideValue.
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Globalization
Imports System.Windows.Media
Imports System.Windows.Controls


Public Class FontNameConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter


    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Source is the family name string the FontFamily was built from; any other input,
        ' including Nothing, gives the name Arial.
        If TypeOf value Is FontFamily Then

            Dim result As String = String.Empty
            result = DirectCast(value, FontFamily).Source
            Return result

        End If
        Return "Arial"
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' Expects a ComboBoxItem whose Content is the font name, e.g. Content Verdana becomes a
        ' Verdana FontFamily; any other value gives Arial.
        If TypeOf value Is ComboBoxItem Then
            Return New FontFamily(TryCast(value, ComboBoxItem).Content.ToString)
        End If

        Return New FontFamily("Arial")
    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function
End Class
