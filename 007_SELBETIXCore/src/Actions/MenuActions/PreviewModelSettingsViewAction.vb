' A command wrapper for a model sides settings preview whose own execution does no work. It runs
' through the shared NonStackCommandAction Execute path, with its ModelSidesSettings state taken
' from the constructor or the Execute parameter, and reports DoneSuccess at once.
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports System.Windows.Controls
Imports SELBETIX.Core.Windows

Namespace Actions.MenuActions
Public Class PreviewModelSettingsViewAction
    Inherits NonStackCommandAction(Of ModelSidesSettings)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of ModelSidesSettings))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ModelSidesSettings)) As ExecuteStatus
        ' The preview was shown and closed while this action's parameter was built, so nothing is
        ' left to run here.
        Return ExecuteStatus.DoneSuccess
    End Function
#End Region


#Region "Properties"

#Region "BaseAction"

    ''' <summary>
    ''' canExecuteValue is never reassigned, so this is always True.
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
            Return "UpdateModelSettingsViewAction"
        End Get
    End Property

#End Region
#End Region

End Class
End Namespace
