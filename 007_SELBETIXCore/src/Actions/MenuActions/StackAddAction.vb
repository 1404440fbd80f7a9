Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions.MenuActions
''' <summary>
''' Stackable action with no effect of its own. Execute is empty, and Undo and Redo report
''' DoneSuccess without changing any state.
''' </summary>
Public Class StackAddAction

    Inherits StackCommandAction(Of EditorWindowState)

    ''' <summary>
    ''' This is set to True here and never changed in this class, so IsCanExecuteAction always
    ''' returns True.
    ''' </summary>
    Private canExecuteValue As Boolean = True


#Region "LifeCycle"
    ''' <summary>
    ''' Hands the action state to StackCommandAction; this class keeps no reference of its own to
    ''' it.
    ''' </summary>
    Public Sub New(ByVal actionStateValue As ActionState(Of EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of EditorWindowState)) As ExecuteStatus

    End Function

#End Region

#Region "Stack Access"
    ''' <summary>
    ''' Because Redo and Undo change nothing, replaying this entry from the stack in either
    ''' direction leaves the editor window state as it was.
    ''' </summary>
    Public Overrides Function Redo() As ExecuteStatus
        Return ExecuteStatus.DoneSuccess
    End Function

    Public Overrides Function Undo() As ExecuteStatus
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
            ' The name is a literal here, while MinimizeEditorWindowAction returns its name
            ' through a shared ActionName property.
            Return "StackAddAction"
        End Get
    End Property
#End Region
#End Region
End Class
End Namespace
