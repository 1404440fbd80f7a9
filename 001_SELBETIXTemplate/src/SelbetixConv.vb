' WPF helpers for XAML. There are two value converters that are also markup extensions returning
' themselves, so they can be written inline without a resource entry. Both throw from ConvertBack,
' so they suit only one-way bindings. A scroll bar subclass reports whether its value sits at
' either end.
Imports System, Microsoft.VisualBasic
Imports System.Windows, System.Windows.Media
Imports System.Windows.Data, System.Windows.Markup, System.Globalization

Public Class DoubleToGridLengthConverter
Inherits MarkupExtension
Implements IValueConverter

Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
Implements System.Windows.Data.IValueConverter.Convert
' Only a boxed Double becomes a pixel GridLength; an Integer, Nothing or any other value yields a
' zero-width GridLength.
If TypeOf value Is Double Then
Return New GridLength(CDbl(value))
End If
Return New GridLength(0)

End Function

Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object _
Implements System.Windows.Data.IValueConverter.ConvertBack
Throw New NotImplementedException
End Function

Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
Return Me
End Function
End Class

Public Class MathOperationConverter
Inherits MarkupExtension
Implements IValueConverter

Public Function Convert(ByVal value As Object, ByVal targetType As Type, _
ByVal parameter As Object, ByVal culture As CultureInfo) As Object _
Implements System.Windows.Data.IValueConverter.Convert

' The parameter is parsed as an offset added to the value, e.g. value 100 with parameter "-20"
' gives 80.0. Other value types return Nothing.
If TypeOf value Is Double OrElse TypeOf value Is GridLength OrElse TypeOf value Is Integer Then

Dim rp As Double = 0
If parameter IsNot Nothing Then
	' If the text fails to parse, rp stays 0 and the value passes through unchanged. Parsing uses
	' the current culture.
	Double.TryParse(CStr(parameter), rp)
End If
If TypeOf value Is GridLength Then

	' The result is always a pixel GridLength, even for Star or Auto input, since only the numeric
	' Value is kept.
	Return New GridLength(CType(value, GridLength).Value + rp)
Else
	Return (CDbl(value) + rp)
End If


End If
Return Nothing
End Function

Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, _
ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object _
Implements System.Windows.Data.IValueConverter.ConvertBack
Throw New NotImplementedException
End Function

Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
Return Me
End Function
End Class

Public Class UserScrollBar
Inherits System.Windows.Controls.Primitives.ScrollBar

Public Shared ReadOnly InTopProperty As DependencyProperty = DependencyProperty.Register( _
	  "InTop", GetType(Boolean), GetType(UserScrollBar), _
	  New PropertyMetadata(True))
Public Shared ReadOnly InBottomProperty As DependencyProperty = DependencyProperty.Register( _
				"InBottom", GetType(Boolean), GetType(UserScrollBar), _
				New PropertyMetadata(False))

Public Property InTop() As Boolean
Get
Return CType(GetValue(InTopProperty), Boolean)
End Get
Set(ByVal value As Boolean)
SetValue(InTopProperty, value)
End Set
End Property
Public Property InBottom() As Boolean
Get
Return CType(GetValue(InBottomProperty), Boolean)
End Get
Set(ByVal value As Boolean)
SetValue(InBottomProperty, value)
End Set
End Property
Private vidsotok As Double
''' <summary>
''' Both flags are recomputed on every change: InTop is true only at or below Minimum, InBottom only
''' at or above Maximum. They are set before the base call raises ValueChanged, so its handlers see
''' the new flags.
''' </summary>
Protected Overrides Sub OnValueChanged(ByVal oldValue As Double, ByVal newValue As Double)

vidsotok = Me.ActualHeight - Me.ViewportSize - 10
InTop = True
If newValue > Me.Minimum Then InTop = False

InBottom = True
If newValue < Me.Maximum Then InBottom = False
MyBase.OnValueChanged(oldValue, newValue)
End Sub
End Class
