' Resizes the square being dragged to the smaller of the two drag distances and anchors it at the
' start point. The top-left corner moves back by the side when the drag runs left or up, and then
' the square is refreshed. A drag from (0,0) to (80,50) gives a 50 by 50 square at (0,0).
Namespace Actions.EditorFieldActions

Public Class DrawSquareAction
    Inherits DrawShapeAction(Of ActionStates.RectangleState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.RectangleState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.RectangleState)) As ActionGenerals.ExecuteStatus
        SetSidesEquilateralShape(p_actionState)


        With p_actionState.State
            Dim pointStart As System.Windows.Point = GetStartPositionEquilateralShape(.PointStart, .PointEnd, .ShapeObject.Width)

            .RectangleObject.X_left = pointStart.X
            .RectangleObject.Y_top = pointStart.Y

            .RectangleObject.Refresh(.EditorWindowControl)
        End With

    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "DrawRectangleAction"
        End Get
    End Property
End Class
End Namespace
