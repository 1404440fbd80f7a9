' Rounds a bound number to two decimals for display. ConvertBack returns the value unchanged.
Imports System.Windows.Data

Namespace Converters
Public Class ValueToTextConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Formatting then reparsing rounds the number but returns a Double, not text. For example,
        ' 3.14159 becomes "3.14" and then 3.14.
        Return Double.Parse(String.Format("{0:0.00}", value))
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return value
    End Function
End Class
End Namespace
