' Calls the editor window control's Restore whatever state the window is in now. Unlike
' MaximizeRestoreEditorWindowAction, it makes no choice based on state. It is a non-stack command,
' so running it adds nothing to undo history.
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

Public Class RestoreEditorWindowAction
    Inherits Actions.NonStackCommandAction(Of ActionStates.EditorWindowState)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EditorWindowState)) As ExecuteStatus
        With p_actionState.State

            'Restore the Window with for any kind if Window
            .EditorWindowControl.Restore()

        End With
        Return ExecuteStatus.DoneSuccess
    End Function
#End Region

#Region "Properties"

#Region "BaseAction"

    ''' <summary>
    ''' canExecuteValue is never reassigned, so the command is always enabled.
    ''' </summary>
    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property
    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "RestoreEditorWindowAction"
        End Get
    End Property

#End Region
#End Region


End Class
