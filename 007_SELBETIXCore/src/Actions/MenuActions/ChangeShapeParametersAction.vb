' Copies menu choices from the state into the shared GlobalDrawingState: the selected tool, a
' border colour, and the image of the button that was used. Each part is applied only when the
' state supplies it, so one call can change any subset of them.
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Windows
Imports System.Windows.Media

Namespace Actions.MenuActions
    Public Class ChangeShapeParametersAction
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
                Return "ChangeShapeParametersAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of GlobalDrawingActionState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of GlobalDrawingActionState)) As ExecuteStatus
            With p_actionState.State
                ' ToolTypes.None means no tool was chosen, so the current global tool stays as it
                ' is.
                If .SelectedTool <> DrawingGenerals.ToolTypes.None Then
                    GlobalDrawingState.ToolType = .SelectedTool
                    ' Choosing the text tool also sets the global background to transparent and
                    ' the border thickness to 0. For example, choosing Text after a filled,
                    ' bordered shape leaves BackgroundColor transparent and BorderThickness 0.
                    If .SelectedTool = DrawingGenerals.ToolTypes.Text Then
                        GlobalDrawingState.BackgroundColor = Colors.Transparent
                        GlobalDrawingState.BorderThickness = 0
                    End If
                End If

                ' A BorderColor equal to its type's default value counts as not set and leaves the
                ' global border colour unchanged.
                If .BorderColor <> Nothing Then
                    GlobalDrawingState.BorderColor = .BorderColor
                End If

                ' The button image is updated only when a button came with the state.
                If .UserButton IsNot Nothing Then
                    .UserButton.Image = .Image
                End If
            End With
        End Function
    End Class
End Namespace
