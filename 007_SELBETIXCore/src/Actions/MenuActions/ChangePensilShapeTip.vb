Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Windows

Namespace Actions.MenuActions
    ''' <summary>
    ''' Stores a pencil tip taken directly from the state and updates the button image.
    ''' ChangePenParametersAction writes the same GlobalDrawingState setting, deriving it from a pen
    ''' type.
    ''' </summary>
    Public Class ChangePensilShapeTip
        Inherits NonStackCommandAction(Of GlobalDrawingActionState)

        ''' <summary>
        ''' Nothing in this class changes it after this line, so IsCanExecuteAction is always True.
        ''' </summary>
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

        ''' <summary>
        ''' Unlike the other actions in this folder, the key has no Action suffix; it equals the
        ''' class name.
        ''' </summary>
        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "ChangePensilShapeTip"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of GlobalDrawingActionState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of GlobalDrawingActionState)) As ExecuteStatus
            With p_actionState.State
                ' The tip is stored on every run, even when no button is given. Only the image
                ' update depends on UserButton.
                GlobalDrawingState.PensilShapeTip = .SelectedPensilShapeTip
                If .UserButton IsNot Nothing Then
                    ' The image comes from the same state as the tip, so the caller sets both
                    ' before running.
                    .UserButton.Image = .Image
                End If
            End With
        End Function

    End Class
End Namespace
