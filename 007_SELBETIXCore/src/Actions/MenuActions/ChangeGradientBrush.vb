' Applies a gradient chosen from a menu by storing the state's CreatedGradientModel as the shared
' GlobalDrawingState.GradientModel. It is a non-stack command whose can-execute flag stays True.
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Windows

Namespace Actions.MenuActions
    Public Class ChangeGradientBrush
        Inherits NonStackCommandAction(Of GlobalDrawingActionState)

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
                Return "ChangeGradientBrush"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of GlobalDrawingActionState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of GlobalDrawingActionState)) As ExecuteStatus
            With p_actionState.State
                ' The model is assigned as given, so a Nothing model replaces the current one with
                ' Nothing.
                GlobalDrawingState.GradientModel = .CreatedGradientModel
            End With
        End Function

    End Class
End Namespace
