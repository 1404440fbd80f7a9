' Maps a Boolean to a Visibility for binding. ConvertBack hands the incoming value back unchanged.
Imports System.Windows.Data
Imports System.Windows

Namespace Converters
Public Class BoolToVisibleConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' False gives Collapsed, so the element frees its layout space. A null value becomes False
        ' through CType and so also collapses.
        Return If(CType(value, Boolean), Visibility.Visible, Visibility.Collapsed)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return value

    End Function
End Class
End Namespace
