' Formats a numeric or GridLength value as a size string ending in px, with the converter
' parameter giving the maximum number of decimals shown; it returns itself as a XAML markup
' extension.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

Public Class SizeViewConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter

    Private Const SIZE_POINTS_EXTENSION As String = "px"


    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is Double Or TypeOf value Is Single Or TypeOf value Is Integer Or TypeOf value Is GridLength Then
            Dim max As Integer = 0
            ' A missing, non-numeric or negative parameter leaves max at or below zero, so no
            ' decimal placeholders are added and the value rounds to a whole number.
            If parameter IsNot Nothing Then Integer.TryParse(parameter.ToString, max)
            Dim decPart As String = String.Empty
            decPart = "."
            For i As Integer = 0 To max - 1
                decPart += "#"
            Next
            Dim resultObj As Object = value
            If TypeOf (value) Is GridLength Then
                resultObj = DirectCast(value, GridLength).Value
            End If

            ' Example: 3.14159 with parameter 2 builds the format #.## and yields 3.14px, while
            ' 12.5 yields 12.5px because optional digits drop trailing zeros; String.Format uses
            ' the current culture for the decimal separator.
            Return String.Format("{0:#" + decPart + "}", resultObj) + SIZE_POINTS_EXTENSION
        End If
        ' Any other type yields a plain 0 without the px unit.
        Return "0"
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function
End Class
