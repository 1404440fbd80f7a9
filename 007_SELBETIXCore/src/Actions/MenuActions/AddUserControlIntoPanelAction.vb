' Shows one user control in an expandable panel. The container is emptied, the state's control is
' added if there is one, and the expander is opened or closed to match IsExpanded. It is a
' non-stack command whose can-execute flag stays True.
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Windows

Namespace Actions.MenuActions
    ''' <summary>
    ''' Add user control into panel action
    ''' </summary>
    Public Class AddUserControlIntoPanelAction
        Inherits NonStackCommandAction(Of AdditionalPanelWithExpanderState)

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
                Return "AddUserControlIntoPanelAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of AdditionalPanelWithExpanderState))
            MyBase.New(actionStateValue)
        End Sub

        ''' <summary>
        ''' Executes action.
        ''' </summary>
        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of AdditionalPanelWithExpanderState)) As ExecuteStatus
            With p_actionState.State
                ' Without a container nothing changes, and that includes the expander state.
                If .PanelContainer IsNot Nothing Then
                    ' Clearing first means the container holds at most this state's control; with
                    ' no UserPanel it stays empty.
                    .PanelContainer.Children.Clear()
                    If .UserPanel IsNot Nothing Then
                        .PanelContainer.Children.Add(.UserPanel)
                    End If
                    ' Expander is used without a null check, so it must be set whenever
                    ' PanelContainer is.
                    .Expander.IsExpanded = .IsExpanded
                End If
            End With
        End Function
    End Class
End Namespace
