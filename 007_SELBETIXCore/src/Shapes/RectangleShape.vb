' Wraps a WPF Rectangle as a selectable editor shape. When the rectangle is not yet in the
' DrawFieldPanel children, Draw creates it through the window's Graphic at X_left, Y_top with
' Width and Height. Otherwise Refresh initializes it again and then moves and resizes it in place.
Imports SELBETIX.Core.Windows

Namespace Shapes
Public Class RectangleShape
    Inherits Shape

    Private f_rectangle As System.Windows.Shapes.Rectangle

    Public Sub New()
        f_rectangle = New System.Windows.Shapes.Rectangle()
        ' Registers the left-click handler from Shape, so clicking this rectangle attaches a
        ' ResizingAdorner to it.
        AddShapeSelectEvent(f_rectangle)
    End Sub

    Public Property Rectangle() As System.Windows.Shapes.Rectangle
        Get
            Return f_rectangle
        End Get
        Set(ByVal value As System.Windows.Shapes.Rectangle)
            f_rectangle = value
        End Set
    End Property

    Public Overrides ReadOnly Property ShapeType() As ShapeGenerals.ShapePaintingType
        Get
            Return ShapeGenerals.ShapePaintingType.Vector
        End Get
    End Property

    Public Overrides Sub Draw(ByRef window As Windows.IEditorWindow)
        Dim shapeGraphic As Graphic = window.GetGraphic()

        If (Not window.DrawFieldPanel.Children.Contains(f_rectangle)) Then
            shapeGraphic.InitializeShape(Me, f_rectangle)
            shapeGraphic.DrawRectangle(X_left, Y_top, Width, Height, Me)
        Else
            Me.Refresh(window)
        End If
    End Sub

    Public Overrides Sub Refresh(ByRef window As Windows.IEditorWindow)
        Dim shapeGraphic As Graphic = window.GetGraphic()
        shapeGraphic.InitializeShape(Me, f_rectangle)
        shapeGraphic.MoveRectangle(X_left, Y_top, Me)
        shapeGraphic.ResizeRectangle(Width, Height, Me)
    End Sub

    Public Overrides Function GetFrameworkObject() As System.Windows.FrameworkElement
        Return f_rectangle
    End Function
End Class
End Namespace
