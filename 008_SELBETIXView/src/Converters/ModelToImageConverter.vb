' Turns a model name into a bitmap loaded from a relative path under an Images\Models folder. A
' null value passes through as Nothing. ConvertBack always returns Nothing.
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Converters
Public Class ModelToImageConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If value IsNot Nothing Then

            ' The plus operator joins Object and String, so a value "A" gives the path
            ' ..\Images\Models\A.png.
            Dim linkImage As String = "..\Images\Models\" + value + ".png"


            ' BeginInit and EndInit bracket the UriSource assignment, so the bitmap applies the
            ' source once, at EndInit.
            Dim bitmap As New Imaging.BitmapImage()
            bitmap.BeginInit()
            bitmap.UriSource = New Uri(linkImage, UriKind.Relative)
            bitmap.EndInit()

            Return bitmap
        Else
            Return value
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Nothing
    End Function
End Class
End Namespace
