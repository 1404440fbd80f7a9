' Draws a thumb-task mark as an image shape: Refresh renders a colored vector path into a 100 by
' 100 bitmap and stores it as the fill image. The default constructor takes the global border
' color and renders at once. The full constructor restores a shape from saved values and keeps the
' given fill image without rendering. CreateSerializedObject re-renders before copying the shape
' into its properties record.
Imports DrawToolsLib
Imports System.Windows
Imports System.Windows.Media

Namespace AdditionalShapes.Shapes
Public Class ThumbTaskAdditionalShape
    Inherits AdditionalShapeBase

    Public Sub New()
        MyBase.New()
        Me.ObjectColor = Core.GlobalDrawingState.BorderColor
        LineWidth = 0
        ' Passing an empty Color tells Refresh to keep the ObjectColor just set.
        Refresh(Me.ObjectColor, 0, New Color())

    End Sub
    Public Sub New(ByVal left As Double, ByVal top As Double, ByVal right As Double, ByVal bottom As Double, ByVal _thickness As Double, ByVal lineWidth As Double, ByVal objectFillImage As ImageSource, ByVal actualScale As Double, ByVal a As Byte, ByVal r As Byte, ByVal g As Byte, ByVal b As Byte)
        MyBase.New()
        Me.transformGroup = Nothing
        Me.rectangleLeft = left
        Me.rectangleTop = top
        Me.rectangleRight = right
        Me.rectangleBottom = bottom
        Me.Thickness = _thickness
        Me.graphicsLineWidth = 0
        ' The border color is rebuilt from the four saved bytes, e.g. 255, 0, 0, 255 gives opaque
        ' blue.
        Me.graphicsObjectColor = Color.FromArgb(a, r, g, b)
        Me.graphicsActualLineScale = actualScale
        Me.graphicsObjectFillColor = Colors.Transparent
        Me.graphicsObjectFillImage = objectFillImage
    End Sub
    ''' <summary>
    ''' Allows to refresh Thumb shape
    ''' </summary>
    ''' <param name="colorBorder">Color to fill thumbShape</param>
    ''' <param name="_thickness">Thickness of child control</param>
    ''' <param name="colorFill">Color of background</param>
    ''' <remarks></remarks>
    Public Overrides Sub Refresh(ByVal colorBorder As Color, ByVal _thickness As Double, ByVal colorFill As Color)
        ' A default Color means no color was given, so the current ObjectColor is kept; any other
        ' value, e.g. Colors.Red, replaces it.
        If colorBorder <> New Color() Then
            Me.ObjectColor = colorBorder
        End If
        Dim thumnPath As New ThumnTaskPath(Me.ObjectColor)
        ' Measure, Arrange and UpdateLayout lay the path out at 100 by 100, so it has a size when
        ' the brush captures it.
        thumnPath.Measure(New Size(Double.PositiveInfinity, Double.PositiveInfinity))
        thumnPath.Arrange(New Rect(0, 0, 100, 100))
        thumnPath.UpdateLayout()
        Dim visual As New DrawingVisual()
        Dim context As DrawingContext = visual.RenderOpen()
        context.DrawRectangle(New VisualBrush(thumnPath), Nothing, New Rect(0, 0, 100, 100))
        ' The context must be closed before rendering, because the drawing is committed to the
        ' visual only on Close.
        context.Close()
        ' At 96 DPI one device-independent unit equals one pixel, so the 100 by 100 rectangle
        ' fills the bitmap exactly.
        Dim targetBitmap As New Imaging.RenderTargetBitmap(100, 100, 96, 96, PixelFormats.Pbgra32)
        targetBitmap.Render(visual)
        Me.ObjectFillImage = targetBitmap
    End Sub
    ''' <summary>
    ''' Allows to create thumbTask "serialized object"
    ''' </summary>
    ''' <returns>"serialized object"</returns>
    ''' <remarks></remarks>
    Public Overrides Function CreateSerializedObject() As PropertiesGraphicsBase
        ' Re-rendering first makes the stored fill image match the current ObjectColor.
        Refresh(Me.ObjectColor, 0, New Color())
        Return New Properties.PropertiesThumbTaskAdditionalShape(Me)
    End Function
End Class
End Namespace
