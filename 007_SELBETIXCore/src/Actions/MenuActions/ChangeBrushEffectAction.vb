Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Windows

Namespace Actions.MenuActions
    ''' <summary>
    ''' Two effects come from one GlobalDrawingActionState: the shared brush effect and the image of
    ''' the pressed button.
    ''' </summary>
    Public Class ChangeBrushEffectAction
        Inherits NonStackCommandAction(Of GlobalDrawingActionState)

        ''' <summary>
        ''' Nothing in this class changes it after this line, so the action always reports that it
        ''' can run.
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
        ''' A fixed key that matches the class name; Name forwards to it.
        ''' </summary>
        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "ChangeBrushEffectAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of GlobalDrawingActionState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of GlobalDrawingActionState)) As ExecuteStatus
            With p_actionState.State
                ' Brighten is never stored as the brush effect. Choosing it keeps the previous
                ' effect, while the button image still updates.
                If .SelectedBrushEffect <> DrawingGenerals.BrushEffects.Brighten Then
                    ' Writes the shared GlobalDrawingState, so the effect applies to later
                    ' drawing, not only to this action's state. For example, with effect A stored
                    ' and Brighten chosen, A stays stored.
                    GlobalDrawingState.BrushEffect = .SelectedBrushEffect
                End If
                ' Checked apart from the effect, so a missing button skips only the image update.
                If .UserButton IsNot Nothing Then
                    .UserButton.Image = .Image
                End If
            End With
        End Function

    End Class

End Namespace
