' Moves the free end of the line being drawn to the pointer and refreshes it. The start end stays
' where StartDrawLineAction placed X_left and Y_top, and no width or height is set here.
Namespace Actions.EditorFieldActions

Public Class DrawLineAction
    Inherits DrawShapeAction(Of ActionStates.LineState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.LineState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.LineState)) As ActionGenerals.ExecuteStatus
        With p_actionState.State


            .LineObject.X2_left = .PointEnd.X
            .LineObject.Y2_top = .PointEnd.Y
            .LineObject.Refresh(.EditorWindowControl)
        End With
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "DrawLineActionName"
        End Get
    End Property
End Class
End Namespace
