' Updates the ellipse being dragged. The base step sets its width and height to the drag
' distances, and the ellipse is then positioned so its box spans from the start point to the
' pointer in any drag direction.
Namespace Actions.EditorFieldActions

Public Class DrawEllipseAction
    Inherits DrawShapeAction(Of ActionStates.EllipseState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EllipseState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EllipseState)) As ActionGenerals.ExecuteStatus
        MyBase.ExecuteActionEvent(p_actionState)

        With p_actionState.State
            ' Start (50,80) and end (10,20) give a 40 by 60 ellipse at (10,20); with Uniform
            ' stretch it becomes 40 by 40.
            SetShapeInitSizeAndPosition(.EllipseObject, .PointStart, .PointEnd)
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
            Return "DrawEllipseAction"
        End Get
    End Property
End Class
End Namespace
