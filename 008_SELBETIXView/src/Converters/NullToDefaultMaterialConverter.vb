' Supplies a white diffuse material when the bound material is null and passes any other value
' through. ConvertBack returns Nothing.
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Media3D

Namespace Converters
Public Class NullToDefaultMaterialConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value Is Nothing Then
            ' A new material and brush are built on each null conversion, so the returned objects
            ' are never shared between bindings.
            Dim diffuseDefault As New DiffuseMaterial()
            Dim brush As New SolidColorBrush()
            brush.Color = Colors.White
            diffuseDefault.Brush = brush


            Return diffuseDefault
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
