' Updates a rectangle while it is being drawn on the editor field. The base drawing step runs
' first. The rectangle then gets its size and position from the start and end points and is
' refreshed in the editor window.
Imports SELBETIX.Core.Actions.ActionStates

''' <summary>
''' Draw rectangle action.
''' </summary>
Namespace Actions.EditorFieldActions
    Partial Public Class DrawRectangleAction
        Inherits DrawShapeAction(Of RectangleState)

        Public ReadOnly Overrides Property Name As String
            Get
                Return ActionName
            End Get
        End Property

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "DrawRectangleAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of RectangleState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of RectangleState)) As ExecuteStatus
            MyBase.ExecuteActionEvent(p_actionState)
            With p_actionState.State
                ' Both points go to SetShapeInitSizeAndPosition before Refresh, so the redraw
                ' shows the latest geometry.
                SetShapeInitSizeAndPosition(.RectangleObject, .PointStart, .PointEnd)

                .RectangleObject.Refresh(.EditorWindowControl)
            End With

        End Function
    End Class
End Namespace
