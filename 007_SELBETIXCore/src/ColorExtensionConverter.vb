' Turns a bound Color into its RGB inverse for WPF bindings, and acts as a XAML markup extension
' by returning itself from ProvideValue, so it can be written inline wherever a converter is
' expected. The conversion runs one way: Convert inverts, and ConvertBack throws.
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Globalization
Imports System.Windows.Media

Public Class ColorExtensionConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter

    Public Sub New()
    End Sub

    Public Sub New(InputColor As Color)
        Me.InputColor = InputColor
        Me.ReverseColor = False
    End Sub

    Private f_InputColor As Color = Colors.White
    ''' <summary>
    ''' ConstructorArgument tells XAML writers that this property maps to the constructor parameter
    ''' of the same name; the backing field starts as white.
    ''' </summary>
    <ConstructorArgumentAttribute("InputColor")> _
    Public Property InputColor() As Color
        Get
            Return f_InputColor
        End Get
        Set(ByVal value As Color)
            f_InputColor = value
        End Set
    End Property

    Private f_ReverseColor As Boolean
    <ConstructorArgumentAttribute("ReverseColor")> _
    Public Property ReverseColor() As Boolean
        Get
            Return f_ReverseColor
        End Get
        Set(ByVal value As Boolean)
            f_ReverseColor = value
        End Set
    End Property

    Public Overrides Function ProvideValue( _
    ByVal serviceProvider As IServiceProvider) As Object
        Return Me
    End Function

    ''' <summary>
    ''' Each RGB channel becomes 255 minus itself while alpha is kept, e.g. A=255 R=10 G=200 B=30
    ''' becomes A=255 R=245 G=55 B=225; the subtraction stays within a byte because channels range
    ''' from 0 to 255.
    ''' </summary>
    Private Function RevertColor(p_inputColor As Color) As Color

        Return New Color() With {.A = p_inputColor.A, _
                                 .R = CByte(255 - p_inputColor.R), _
                                 .G = CByte(255 - p_inputColor.G), _
                                 .B = CByte(255 - p_inputColor.B)}

    End Function

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Values that are not a Color, including Nothing, yield Nothing rather than an exception.
        If TypeOf value Is Color Then
            Return Me.RevertColor(DirectCast(value, Color))
        End If

        Return Nothing
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function
End Class
