' A stack command that routes undo and redo to the draw canvas of the layer currently selected in
' the editor window's layers view model. As a StackAction, it pushes itself onto the editor window
' through AddTopAction after executing, and its Undo and Redo act on that canvas when called. With
' no layer selected, the user sees a message box and the call still returns DoneSuccess.
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions.MenuActions
Public Class FinishDravingCanvasAction
    Inherits StackCommandAction(Of EditorWindowState)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"

    Public Sub New(ByVal actionStateValue As ActionState(Of EditorWindowState))

        MyBase.New(actionStateValue)
    End Sub

#End Region


#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of EditorWindowState)) As ExecuteStatus

    End Function

#End Region

#Region "Stack Access"
    Public Overrides Function Redo() As ExecuteStatus

        ' The layer is looked up at call time, not when the action was stacked, so replay acts on
        ' whichever layer is selected now.
        If Me.ActionState.State.EditorWindowControl.LayersVM.SelectedLayer IsNot Nothing Then
            Me.ActionState.State.EditorWindowControl.LayersVM.SelectedLayer.DrawCanvas.Redo()
        Else
            System.Windows.MessageBox.Show("For Redo options select a Layer please.")
        End If

        ' DoneSuccess is returned on both branches, so the status does not show whether a canvas
        ' was actually changed.
        Return ExecuteStatus.DoneSuccess
    End Function

    Public Overrides Function Undo() As ExecuteStatus

        If Me.ActionState.State.EditorWindowControl.LayersVM.SelectedLayer IsNot Nothing Then
            Me.ActionState.State.EditorWindowControl.LayersVM.SelectedLayer.DrawCanvas.Undo()
        Else
            System.Windows.MessageBox.Show("For Undo options select a Layer please.")
        End If

        Return ExecuteStatus.DoneSuccess
    End Function
#End Region

#Region "Properties"

#Region "BaseAction"

    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "FinishDravingCanvasAction"
        End Get
    End Property
#End Region
#End Region
End Class
End Namespace
