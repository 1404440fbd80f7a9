Imports System.Windows.Markup
Imports System.Windows.Media

Namespace Controls.Models3D
''' <summary>
''' The soft shadow that ShadowEffect paints under a model: a black patch fading out to its edges,
''' drawn in the unit square and kept Padding away from each side. WPF lets no class derive from
''' Drawing, so the element hands its Drawing to the brush as a markup extension.
''' </summary>
Public Class ShadowDrawing
    Inherits MarkupExtension

    Public Property Padding As Double

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim fill As New RadialGradientBrush(Colors.Black, Colors.Transparent)
        Dim area As New RectangleGeometry(New Rect(Padding, Padding, 1 - 2 * Padding, 1 - 2 * Padding))
        Return New GeometryDrawing(fill, Nothing, area)
    End Function
End Class
End Namespace
