' Shared base for finishing any shape drawing, derived from StackCommandAction. Executing it
' clears the state's ShapeObject, and its can-execute flag stays True.
Imports SELBETIX.Core.Actions.ActionStates
Imports System.Windows

Namespace Actions.EditorFieldActions
    Public MustInherit Class StopDrawShapeAction(Of T As {New, CurrentShapeState})
        Inherits StackCommandAction(Of T)

        Private canExecuteValue As Boolean = True

        Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
            Get
                Return canExecuteValue
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return ActionName
            End Get
        End Property

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "StopDrawShapeAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of T))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of T)) As ExecuteStatus
            With p_actionState.State
                ' After this, StartDrawShapeAction skips its style copy for this state until a new
                ' ShapeObject is assigned.
                .ShapeObject = Nothing
            End With
        End Function
    End Class
End Namespace
