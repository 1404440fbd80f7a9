' Records the shape being drawn, with its start and end points, stroke and fill brushes, stroke
' thickness and canvas, on top of the editor window state. Copy lets EditorWindowState fill its
' fields first and then writes these onto the same target, cloning only the canvas.
Imports SELBETIX.Core.Shapes

Namespace Actions.ActionStates
Public Class CurrentShapeState
    Inherits EditorWindowState

#Region " Fields "
    Private f_shape As Shape

    Private f_pointStart As System.Windows.Point

    Private f_pointEnd As System.Windows.Point

    Private f_stroke As System.Windows.Media.SolidColorBrush

    Private f_fill As System.Windows.Media.SolidColorBrush

    Private f_StrokeThickness As Integer

    Private f_Canvas As System.Windows.Controls.Canvas
#End Region

#Region " Constructors "
    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' Overridable, and Copy assigns it through the property on the target, so a subclass override
    ''' of the setter also runs during copying.
    ''' </summary>
    Public Overridable Property ShapeObject As Shape
        Get
            Return f_shape
        End Get
        Set(value As Shape)
            f_shape = value
        End Set
    End Property

    Public Property PointStart As System.Windows.Point
        Get
            Return f_pointStart
        End Get
        Set(value As System.Windows.Point)
            f_pointStart = value
        End Set
    End Property

    Public Property PointEnd As System.Windows.Point
        Get
            Return f_pointEnd
        End Get
        Set(value As System.Windows.Point)
            f_pointEnd = value
        End Set
    End Property


    Public Property Stroke As System.Windows.Media.SolidColorBrush
        Get
            Return f_stroke
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            f_stroke = value
        End Set
    End Property


    Public Property Fill As System.Windows.Media.SolidColorBrush
        Get
            Return f_fill
        End Get
        Set(value As System.Windows.Media.SolidColorBrush)
            f_fill = value
        End Set
    End Property

    Public Property StrokeThickness As Integer
        Get
            Return f_StrokeThickness
        End Get
        Set(value As Integer)
            f_StrokeThickness = value
        End Set
    End Property

    Public Property CanvasField As System.Windows.Controls.Canvas
        Get
            Return f_Canvas
        End Get
        Set(value As System.Windows.Controls.Canvas)
            f_Canvas = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overrides Function Copy() As IActionState
        Return Copy(Nothing)
    End Function

    ''' <summary>
    ''' A target that is passed in must be a CurrentShapeState or a subclass, or the casts below
    ''' throw InvalidCastException.
    ''' </summary>
    Public Overrides Function Copy(stateObj As IActionState) As IActionState
        If stateObj Is Nothing Then
            stateObj = New CurrentShapeState()
        End If

        MyBase.Copy(stateObj)

        ' The two brushes are reference objects, so the copy refers to the same SolidColorBrush
        ' instances as the source, and ShapeObject is assigned as is; the two Point fields are
        ' structures and are copied by value.
        DirectCast(stateObj, CurrentShapeState).ShapeObject = f_shape
        DirectCast(stateObj, CurrentShapeState).PointStart = f_pointStart
        DirectCast(stateObj, CurrentShapeState).PointEnd = f_pointEnd
        DirectCast(stateObj, CurrentShapeState).Stroke = f_stroke
        DirectCast(stateObj, CurrentShapeState).Fill = f_fill
        DirectCast(stateObj, CurrentShapeState).StrokeThickness = f_StrokeThickness

        ' Only the canvas passes through CloneElement, so it is the one field here that does not
        ' receive the source's own object.
        DirectCast(stateObj, CurrentShapeState).CanvasField = f_Canvas.CloneElement()


        Return stateObj
    End Function
#End Region

End Class
End Namespace
