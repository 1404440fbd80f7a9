Imports System.Windows.Controls.Primitives
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.ActionStates

''' <summary>
''' This closes the editor window held in the state. The action keeps nothing that could reopen
''' it.
''' </summary>
Public Class CloseEditorWindowAction
    Inherits NonStackCommandAction(Of EditorWindowState)


    ''' <summary>
    ''' Value shows if action can be executed.
    ''' </summary>
    Private canExecuteValue As Boolean = True


    ''' <summary>
    ''' Create close window action instance.
    ''' </summary>
    ''' <param name="actionStateValue"> Action state vaue.</param>
    Public Sub New(ByVal actionStateValue As ActionState(Of EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub

    ''' <summary>
    ''' Gets a sign shows that action can be performed.
    ''' </summary>
    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    ''' <summary>
    ''' Get action name.
    ''' </summary>
    Public Overrides ReadOnly Property Name As String
        Get
            Return CloseEditorWindowAction.ActionName
        End Get
    End Property

    ''' <summary>
    ''' Action name.
    ''' </summary>
    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "CloseEditorWindowAction"
        End Get
    End Property

    ''' <summary>
    ''' Runs action.
    ''' </summary>
    ''' <param name="p_actionState"> Action state.</param>
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of EditorWindowState)) As ExecuteStatus
        ' EditorWindowControl must be set. A Nothing value throws NullReferenceException
        ' before any status is returned.
        p_actionState.State.EditorWindowControl.Close()
        ' Success is reported whenever Close returns without throwing.
        Return ExecuteStatus.DoneSuccess
    End Function


End Class
