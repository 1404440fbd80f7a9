Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Windows

Namespace Actions.MenuActions
    ''' <summary>
    ''' Turns a pen type chosen in the menu into a pencil tip in GlobalDrawingState.
    ''' ChangePensilShapeTip writes the same setting straight from a tip value, so whichever of the
    ''' two runs later sets the tip.
    ''' </summary>
    Public Class ChangePenParametersAction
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
                Return "ChangePenParametersAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of GlobalDrawingActionState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of GlobalDrawingActionState)) As ExecuteStatus
            With p_actionState.State
                ' The tip the command chose is stored on every run, even when no button is given.
                ' Only the image update depends on UserButton. Any other pen type gives the Point tip.
                Select Case .PenType
                    ' Each named pen type maps to the tip of the same name: for example,
                    ' PenType.BevelToLeft stores PensilShapeTips.BevelToLeft.
                    Case DrawingGenerals.PenType.BevelToLeft
                        GlobalDrawingState.PensilShapeTip = DrawingGenerals.PensilShapeTips.BevelToLeft
                    Case DrawingGenerals.PenType.BevelToRight
                        GlobalDrawingState.PensilShapeTip = DrawingGenerals.PensilShapeTips.BevelToRight
                    Case DrawingGenerals.PenType.Vertical
                        GlobalDrawingState.PensilShapeTip = DrawingGenerals.PensilShapeTips.Vertical
                    Case DrawingGenerals.PenType.Horizontal
                        GlobalDrawingState.PensilShapeTip = DrawingGenerals.PensilShapeTips.Horizontal
                    ' Point is the fallback, so a PenType added without its own Case here gets a
                    ' point tip.
                    Case Else
                        GlobalDrawingState.PensilShapeTip = DrawingGenerals.PensilShapeTips.Point
                End Select
                ' Runs after the tip is stored, so a missing button cannot stop the setting from
                ' changing.
                If .UserButton IsNot Nothing Then
                    .UserButton.Image = .Image
                End If
            End With
        End Function
    End Class
End Namespace
