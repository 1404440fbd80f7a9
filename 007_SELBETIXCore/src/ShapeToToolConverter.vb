Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Globalization
Imports System.Windows.Media

''' <summary>
''' Converts the application's selected drawing tool into the tool enum the drawing canvas uses, so
''' a WPF binding can drive the canvas from that selection. Because it derives from MarkupExtension,
''' it can be written inline in XAML binding markup instead of being declared as a resource. The
''' XAML parser calls ProvideValue and gets the converter back, and the binding then calls Convert
''' each time its source value changes. No state is kept between calls.
''' </summary>
Public Class ShapeToToolConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter


    ''' <summary>
    ''' Maps each tool to the canvas tool that draws it: Brush to Scribble, RoundedSquare to
    ''' Squiggle and Star to StarBurst, the others to the canvas tool of the same name. Pointer,
    ''' Eraser, Shape and non-ToolTypes input give ToolType.None.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' The type test comes first, so Nothing, strings or values of other enums are never cast
        ' and go straight to the shared fallback at the end.
        If TypeOf value Is DrawingGenerals.ToolTypes Then
            Select Case CType(value, DrawingGenerals.ToolTypes)
                Case DrawingGenerals.ToolTypes.Pen
                    Return DrawToolsLib.ToolType.Pen
                Case DrawingGenerals.ToolTypes.None
                    Return DrawToolsLib.ToolType.None
                Case DrawingGenerals.ToolTypes.Text
                    Return DrawToolsLib.ToolType.Text
                Case DrawingGenerals.ToolTypes.Shape_Line
                    Return DrawToolsLib.ToolType.Line
                Case DrawingGenerals.ToolTypes.Pointer
                    ' Pointer gives None, the same result as ToolTypes.None, so the canvas has no
                    ' drawing tool while the pointer is chosen.
                    Return DrawToolsLib.ToolType.None
                Case DrawingGenerals.ToolTypes.Fill
                    Return DrawToolsLib.ToolType.Fill
                Case DrawingGenerals.ToolTypes.Shape_Ellipse
                    Return DrawToolsLib.ToolType.Ellipse
                Case DrawingGenerals.ToolTypes.Shape_Rectangle
                    Return DrawToolsLib.ToolType.Rect
                Case DrawingGenerals.ToolTypes.Shape_Arrow
                    Return DrawToolsLib.ToolType.Arrow
                Case DrawingGenerals.ToolTypes.Shape_ThumbTask
                    Return DrawToolsLib.ToolType.Thumb
                Case DrawingGenerals.ToolTypes.Shape_Circle
                    Return DrawToolsLib.ToolType.Circle
                Case DrawingGenerals.ToolTypes.Shape_Square
                    Return DrawToolsLib.ToolType.Square
                Case DrawingGenerals.ToolTypes.Image
                    Return DrawToolsLib.ToolType.Image
                Case DrawingGenerals.ToolTypes.GradientFill
                    Return DrawToolsLib.ToolType.Gradient
                Case DrawingGenerals.ToolTypes.Shape_Polygon
                    Return DrawToolsLib.ToolType.Polygon
                Case DrawingGenerals.ToolTypes.Shape_RoundedSquare
                    Return DrawToolsLib.ToolType.Squiggle
                Case DrawingGenerals.ToolTypes.Shape_CheckMark
                    Return DrawToolsLib.ToolType.CheckMark
                Case DrawingGenerals.ToolTypes.Brush
                    Return DrawToolsLib.ToolType.Scribble
                Case DrawingGenerals.ToolTypes.Shape_NoSign
                    Return DrawToolsLib.ToolType.NoSign
                Case DrawingGenerals.ToolTypes.Shape_RegistrationTarget
                    Return DrawToolsLib.ToolType.RegistrationTarget
                Case DrawingGenerals.ToolTypes.Shape_Star
                    Return DrawToolsLib.ToolType.StarBurst
                ' Any ToolTypes member without a Case here leaves the Select and reaches the final
                ' Return, so a newly added member maps to None until it gets its own Case.
                Case Else
                    Exit Select
            End Select
        End If
        ' Every path ends in a DrawToolsLib.ToolType value, so the binding target never receives
        ' Nothing from this converter.
        Return DrawToolsLib.ToolType.None
    End Function

    ''' <summary>
    ''' One-way only. Writing back throws NotImplementedException.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' A binding that pushes target changes back to its source would hit this throw, so
        ' bindings using this converter need to stay one-way.
        Throw New NotImplementedException
    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        ' Returning the instance itself lets the markup usage serve directly as the binding's
        ' Converter.
        Return Me
    End Function
End Class
