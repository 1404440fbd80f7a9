' Wraps a WPF Ellipse as an editor shape that is drawn through the window's Graphic. Draw takes
' one of two paths. If the ellipse is not yet a child of the window's DrawFieldPanel, it hands
' this shape and the ellipse to InitializeShape, then calls DrawEllipse at X_left, Y_top with
' Width and Height. Otherwise it calls Refresh, which initializes again and then moves and resizes
' the existing element.
Imports SELBETIX.Core.Windows

Namespace Shapes
Public Class EllipseShape

    Inherits Shape

    Private f_Ellipse As System.Windows.Shapes.Ellipse

    Public Sub New()
        EllipseObject = New System.Windows.Shapes.Ellipse()
    End Sub

    Public Property Ellipse() As System.Windows.Shapes.Ellipse
        Get
            Return EllipseObject
        End Get
        Set(ByVal value As System.Windows.Shapes.Ellipse)
            EllipseObject = value
        End Set
    End Property

    ''' <summary>
    ''' Ellipse and this property read and write the same field, so a subclass that sets it replaces
    ''' the element that Draw, Refresh and GetFrameworkObject use.
    ''' </summary>
    Protected Property EllipseObject() As System.Windows.Shapes.Ellipse
        Get
            Return f_Ellipse
        End Get
        Set(ByVal value As System.Windows.Shapes.Ellipse)
            f_Ellipse = value
        End Set
    End Property

    Public Overrides ReadOnly Property ShapeType() As ShapeGenerals.ShapePaintingType
        Get
            Return ShapeGenerals.ShapePaintingType.Vector
        End Get
    End Property

    Public Overrides Sub Draw(ByRef window As Windows.IEditorWindow)
        Dim shapeGraphic As Graphic = window.GetGraphic()

        If (Not window.DrawFieldPanel.Children.Contains(f_Ellipse)) Then
            shapeGraphic.InitializeShape(Me, f_Ellipse)
            shapeGraphic.DrawEllipse(X_left, Y_top, Width, Height, Me)
        Else
            Me.Refresh(window)
        End If
    End Sub
    Public Overrides Sub Refresh(ByRef window As Windows.IEditorWindow)
        Dim shapeGraphic As Graphic = window.GetGraphic()
        shapeGraphic.InitializeShape(Me, f_Ellipse)
        shapeGraphic.MoveEllipse(X_left, Y_top, Me)
        shapeGraphic.ResizeEllipse(Width, Height, Me)
    End Sub

    Public Overrides Function GetFrameworkObject() As System.Windows.FrameworkElement
        Return f_Ellipse
    End Function
End Class
End Namespace
