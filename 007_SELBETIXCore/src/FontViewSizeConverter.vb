' Supplies a display font size for a bound FontFamily and returns itself as a XAML markup
' extension; Convert yields 19 for any input.
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Windows.Media


Public Class FontViewSizeConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter

    ''' <summary>
    ''' The default size is typed Double so that bindings to a font size receive a Double.
    ''' </summary>
    Private Const FontDefaultSize As Double = 19

    Public Sub New()
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    ''' <summary>
    ''' The font argument is not read, so FontFamily and non-FontFamily inputs produce the same 19.
    ''' </summary>
    Private Function GetFontSize(p_Font As FontFamily) As Double
        Return FontDefaultSize
    End Function

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is FontFamily Then

            Return Me.GetFontSize(DirectCast(value, FontFamily))
        End If
        Return FontDefaultSize
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
