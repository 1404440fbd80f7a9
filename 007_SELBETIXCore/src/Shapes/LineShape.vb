' Wraps a WPF Line as an editor shape. When the line is not yet among the DrawFieldPanel children,
' Draw adds it through the window's Graphic from (X_left, Y_top) to (X2_left, Y2_top). Otherwise
' Draw defers to Refresh.
Imports SELBETIX.Core.Windows

Namespace Shapes

Public Class LineShape
    Inherits Shape

    Private f_Line As System.Windows.Shapes.Line

    Public Sub New()
        f_Line = New System.Windows.Shapes.Line()
    End Sub

    Public Property Line() As System.Windows.Shapes.Line
        Get
            Return f_Line
        End Get
        Set(ByVal value As System.Windows.Shapes.Line)
            f_Line = value
        End Set
    End Property

    Public Overrides Sub Draw(ByRef window As IEditorWindow)
        Dim shapeGraphic As Graphic = window.GetGraphic()

        If (Not window.DrawFieldPanel.Children.Contains(f_Line)) Then
            shapeGraphic.InitializeShape(Me, f_Line)
            shapeGraphic.DrawLine(X_left, Y_top, X2_left, Y2_top, Me)
        Else
            Me.Refresh(window)
        End If
    End Sub

    Public Overrides Function GetFrameworkObject() As System.Windows.FrameworkElement
        Return f_Line
    End Function

    Public Overrides Sub Refresh(ByRef window As IEditorWindow)
        Dim shapeGraphic As Graphic = window.GetGraphic()
        shapeGraphic.InitializeShape(Me, f_Line)
        ' Only the end point X2_left, Y2_top is passed on refresh; the start coordinates are not
        ' sent.
        shapeGraphic.ResizeLine(X2_left, Y2_top, Me)
    End Sub

    Public Overrides ReadOnly Property ShapeType() As ShapeGenerals.ShapePaintingType
        Get
            Return ShapeGenerals.ShapePaintingType.Vector
        End Get
    End Property
End Class
End Namespace
