' Ends drawing a rectangle as a step derived from StackCommandAction. Execution defers to the
' generic stop step, which clears the state's current shape. Undo takes the rectangle's framework
' element off the editor's draw panel, and Redo draws it again in the same editor window. Both use
' the ActionState stored on the instance, not a passed-in state.
Imports SELBETIX.Core.Actions.ActionStates
Imports System.Windows
Imports System.Windows.Controls
Imports SELBETIX.Core.Windows

''' <summary>
''' Stop drawing rectangle action.
''' </summary>
Namespace Actions.EditorFieldActions
    Public Class StopDrawRectangleAction
        Inherits StopDrawShapeAction(Of RectangleState)

        Public ReadOnly Overrides Property Name As String
            Get
                Return ActionName
            End Get
        End Property

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "StopDrawRectangleAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of RectangleState))
            MyBase.New(actionStateValue)
        End Sub

        'Executes action.
        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of RectangleState)) As ExecuteStatus
            MyBase.ExecuteActionEvent(p_actionState)

        End Function

        'Undoes the action.
        Public Overrides Function Undo() As ExecuteStatus
            ' With no stored state, Undo does nothing; the Contains check removes the element only
            ' while it is on the panel.
            If ActionState IsNot Nothing Then
                Dim frameworkObject = ActionState.State.RectangleObject.GetFrameworkObject()
                If ActionState.State.EditorWindowControl.DrawFieldPanel.Children.Contains(frameworkObject) Then
                    ActionState.State.EditorWindowControl.DrawFieldPanel.Children.Remove(frameworkObject)
                End If
            End If
        End Function

        'Redoes the action.
        Public Overrides Function Redo() As ExecuteStatus
            If ActionState IsNot Nothing Then
                Dim frameworkObject = ActionState.State.RectangleObject.GetFrameworkObject()
                ' Draw runs with the same editor window that the start step used, so the rectangle
                ' that Undo removed is shown again.
                ActionState.State.RectangleObject.Draw(ActionState.State.EditorWindowControl)
            End If
        End Function
    End Class
End Namespace
