Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Globalization
Imports System.Windows.Media

Public Class ShapeToToolConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter


    ''' <summary>
    ''' Maps by the numeric value of ToolTypes, not by its name, so renumbering that enum
    ''' changes the result with no compile error. 0, 3, unlisted values and non-ToolTypes input
    ''' all give ToolType.None.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        If TypeOf value Is DrawingGenerals.ToolTypes Then
            ' CByte needs the enum value to fit 0 to 255. A larger value throws
            ' OverflowException before any case is tried.
            Select Case CByte(value)
                Case 1
                    Return DrawToolsLib.ToolType.Pen
                Case 0
                    Return DrawToolsLib.ToolType.None
                Case 6
                    Return DrawToolsLib.ToolType.Text
                Case 2
                    Return DrawToolsLib.ToolType.Line
                Case 3
                    Return DrawToolsLib.ToolType.None
                Case 4
                    Return DrawToolsLib.ToolType.Fill
                Case 13
                    Return DrawToolsLib.ToolType.Ellipse
                Case 12
                    Return DrawToolsLib.ToolType.Rect
                Case 21
                    Return DrawToolsLib.ToolType.Arrow
                Case 22
                    Return DrawToolsLib.ToolType.Thumb
                Case 10
                    Return DrawToolsLib.ToolType.Circle
                Case 11
                    Return DrawToolsLib.ToolType.Square
                Case 7
                    Return DrawToolsLib.ToolType.Image
                Case 5
                    Return DrawToolsLib.ToolType.Gradient
                Case 14
                    Return DrawToolsLib.ToolType.Polygon
                Case 15
                    Return DrawToolsLib.ToolType.Pentagon
                Case 16
                    Return DrawToolsLib.ToolType.Squiggle
                Case 17
                    Return DrawToolsLib.ToolType.CheckMark
                Case 18
                    Return DrawToolsLib.ToolType.Scribble
                Case 19
                    Return DrawToolsLib.ToolType.NoSign
                Case 20
                    Return DrawToolsLib.ToolType.RegistrationTarget
                Case 8
                    Return DrawToolsLib.ToolType.StarBurst
                Case Else
                    Exit Select
            End Select
        End If
        Return DrawToolsLib.ToolType.None
    End Function

    ''' <summary>
    ''' One-way only. Writing back throws NotImplementedException.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function
End Class
