' Replays undone steps on an editor window by passing MoveStepsCount from an ExecuteActionState to
' the window's Redo, so one call can move several steps. It is a non-stack action, so it never
' pushes itself onto the stack it walks.
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

Public Class RedoAction
    Inherits Actions.NonStackCommandAction(Of ActionStates.ExecuteActionState)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of ActionStates.ExecuteActionState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.ExecuteActionState)) As ExecuteStatus
        With p_actionState.State

            .EditorWindowControl.Redo(.MoveStepsCount)
        End With

        Return ExecuteStatus.DoneSuccess
    End Function
#End Region

#Region "Properties"

#Region "BaseAction"

    ''' <summary>
    ''' canExecuteValue is set only at its declaration, so this is always True.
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
            Return "RedoAction"
        End Get
    End Property

#End Region
#End Region

End Class
