' Abstract base for editor shapes. It stores the geometry and brush settings that subclasses pass
' to the window's Graphic, and leaves Draw, Refresh, GetFrameworkObject and ShapeType to them. It
' also provides click-to-resize support: a subclass opts in by calling AddShapeSelectEvent on its
' WPF element. A left click then removes the adorner this instance last added and attaches a fresh
' ResizingAdorner to the clicked element's adorner layer, so each Shape shows at most one resize
' adorner at a time.
Imports SELBETIX.Core.Windows.Adoners
Imports System.Windows.Input

Namespace Shapes
Public MustInherit Class Shape
    Implements IShape

    Private f_fill As System.Windows.Media.Brush
    Private f_height As Double
    Private f_stroke As System.Windows.Media.Brush
    Private f_strokethickness As Double
    Private f_width As Double
    ''' <summary>
    ''' Start point; X2_left and Y2_top hold the end point that LineShape uses. All four are 0 until
    ''' set.
    ''' </summary>
    Private f_X_left As Double = 0
    Private f_Y_top As Double = 0
    Private f_X2_left As Double = 0
    Private f_Y2_top As Double = 0
    Private f_Stretch As System.Windows.Media.Stretch = System.Windows.Media.Stretch.Fill
    ''' <summary>
    ''' Kept between clicks so the next selection can remove the previous adorner from the layer it
    ''' was added to.
    ''' </summary>
    Private windowResizeAdorner As ResizingAdorner
    Private adornerLayer As System.Windows.Documents.AdornerLayer

    Public MustOverride Sub Refresh(ByRef window As Windows.IEditorWindow) Implements IShape.Refresh

    Public MustOverride Sub Draw(ByRef window As Windows.IEditorWindow) Implements IShape.Draw

    Public MustOverride Function GetFrameworkObject() As System.Windows.FrameworkElement

    Public Sub New()

    End Sub

    Public Property Fill() As System.Windows.Media.Brush
        Get
            Return f_fill
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            f_fill = value
        End Set
    End Property

    Public Property Height() As Double
        Get
            Return f_height
        End Get
        Set(ByVal value As Double)
            f_height = value
        End Set
    End Property

    Public Property Stroke() As System.Windows.Media.Brush
        Get
            Return f_stroke
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            f_stroke = value
        End Set
    End Property

    Public Property StrokeThickness() As Double
        Get
            Return f_strokethickness
        End Get
        Set(ByVal value As Double)
            f_strokethickness = value
        End Set
    End Property

    Public Property Width() As Double
        Get
            Return f_width
        End Get
        Set(ByVal value As Double)
            f_width = value
        End Set
    End Property

    Public Property X_left() As Double
        Get
            Return f_X_left
        End Get
        Set(ByVal value As Double)
            f_X_left = value
        End Set
    End Property

    Public Property Y_top() As Double
        Get
            Return f_Y_top
        End Get
        Set(ByVal value As Double)
            f_Y_top = value
        End Set
    End Property

    Public Property X2_left() As Double
        Get
            Return f_X2_left
        End Get
        Set(ByVal value As Double)
            f_X2_left = value
        End Set
    End Property

    Public Property Y2_top() As Double
        Get
            Return f_Y2_top
        End Get
        Set(ByVal value As Double)
            f_Y2_top = value
        End Set
    End Property

    Public MustOverride ReadOnly Property ShapeType() As ShapeGenerals.ShapePaintingType Implements IShape.ShapeType

    Public Property Stretch() As System.Windows.Media.Stretch
        Get
            Return f_Stretch
        End Get
        Set(ByVal value As System.Windows.Media.Stretch)
            f_Stretch = value
        End Set
    End Property

    ''' <summary>
    ''' True only for Vector shapes; each shape class shown here reports Vector.
    ''' </summary>
    Public Overridable ReadOnly Property IsSelectable() As Boolean
        Get
            Return ShapeType = ShapeGenerals.ShapePaintingType.Vector
        End Get
    End Property

    Protected Sub AddShapeSelectEvent(ByVal targetShape As System.Windows.Shapes.Shape)
        AddHandler targetShape.MouseLeftButtonDown, AddressOf shape_Selected
    End Sub

    Protected Sub shape_Selected(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Both are Nothing before the first click, so nothing is removed then.
        If adornerLayer IsNot Nothing AndAlso windowResizeAdorner IsNot Nothing Then
            adornerLayer.Remove(windowResizeAdorner)
        End If
        ' The handler is attached to a WPF Shape, so sender is that element; the
        ' MouseButtonEventArgs arrive as MouseEventArgs through VB's relaxed delegate conversion.
        CreateEventAdorners(CType(sender, System.Windows.Shapes.Shape))
        AddEventAdorners(CType(sender, System.Windows.Shapes.Shape), windowResizeAdorner)
    End Sub

    Private Sub CreateEventAdorners(ByVal targetShape As System.Windows.Shapes.Shape)
        windowResizeAdorner = New ResizingAdorner(targetShape)
        ' Parent is cast to FrameworkElement, so a parent of another type raises
        ' InvalidCastException, while a missing parent passes Nothing.
        windowResizeAdorner.ParentElementControl = CType(targetShape.Parent, System.Windows.FrameworkElement)
        windowResizeAdorner.ResizingElementControl = targetShape
    End Sub

    Private Sub AddEventAdorners(ByVal adornerControlElement As System.Windows.UIElement, ByVal adorner As System.Windows.Documents.Adorner)
        ' The element must have an adorner layer above it; otherwise GetAdornerLayer returns
        ' Nothing and the Add call would then throw.
        adornerLayer = System.Windows.Documents.AdornerLayer.GetAdornerLayer(adornerControlElement)
        adornerLayer.Add(adorner)
    End Sub
End Class
End Namespace
