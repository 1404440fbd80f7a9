Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

''' <summary>
''' Minimizes the editor window. MaximizeRestoreEditorWindowAction later reads WindowPreviousState
''' to bring it back to normal or maximized.
''' </summary>
Public Class MinimizeEditorWindowAction
    Inherits Actions.NonStackCommandAction(Of ActionStates.EditorWindowState)

    ''' <summary>
    ''' This is set to True here and never changed in this class, so IsCanExecuteAction always
    ''' returns True.
    ''' </summary>
    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    ''' <summary>
    ''' This derives from NonStackCommandAction, so minimizing is not recorded for Undo or Redo.
    ''' </summary>
    Public Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EditorWindowState)) As ExecuteStatus
        ' The window is reached through the state passed in, not through a field; if State or
        ' EditorWindowControl is Nothing, this throws a NullReferenceException before any status
        ' is returned.
        p_actionState.State.EditorWindowControl.Minimize()
        ' Always reports DoneSuccess.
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
            ' This delegates to the shared ActionName, so the instance name and the shared name
            ' always match.
            Return ActionName
        End Get
    End Property
    ''' <summary>
    ''' Because this is Shared, callers can read the action's name without constructing an instance.
    ''' </summary>
    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "MinimizeEditorWindowAction"
        End Get
    End Property


#End Region

#End Region


End Class
