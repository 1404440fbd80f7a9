' Resizes the circle being dragged so that its width and height both equal the smaller of the
' horizontal and vertical drag distances. It then moves the top-left corner so the circle grows
' from the start point toward the pointer in any drag direction.
Namespace Actions.EditorFieldActions

Public Class DrawCircleAction
    Inherits DrawShapeAction(Of ActionStates.EllipseState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EllipseState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EllipseState)) As ActionGenerals.ExecuteStatus
        SetSidesEquilateralShape(p_actionState)

        With p_actionState.State
            ' Example: start (100,100) and end (40,70) give side 30, and both axes run backwards,
            ' so the top-left is (70,70).
            Dim pointStart As System.Windows.Point = GetStartPositionEquilateralShape(.PointStart, .PointEnd, .ShapeObject.Width)

            .EllipseObject.X_left = pointStart.X
            .EllipseObject.Y_top = pointStart.Y

            .EllipseObject.Refresh(.EditorWindowControl)
        End With
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "DrawCircleAction"
        End Get
    End Property
End Class
End Namespace
