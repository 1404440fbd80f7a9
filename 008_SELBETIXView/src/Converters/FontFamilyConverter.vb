' Converts a FontFamily to its name string for display. ConvertBack returns the incoming value
' untouched.
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converters
Public Class FontFamilyConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim fm As FontFamily = TryCast(value, FontFamily)
        ' Source is the family name the FontFamily was built from. For example, a family made from
        ' "Arial" yields "Arial".
        Return fm.Source
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return value
    End Function
End Class
End Namespace
