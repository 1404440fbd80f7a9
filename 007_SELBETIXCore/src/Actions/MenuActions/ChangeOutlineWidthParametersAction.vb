Imports DrawToolsLib

Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions.MenuActions
    ''' <summary>
    ''' Unlike the other menu actions here, it writes one global setting and never touches a button
    ''' image.
    ''' </summary>
    Public Class ChangeOutlineWidthParametersAction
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
        ''' A fixed key that matches the class name; Name forwards to it.
        ''' </summary>
        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "ChangeOutlineWidthParametersAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of GlobalDrawingActionState))
            ' Only forwards the state; ExecuteActionEvent reads the thickness from the state it is
            ' given, not from this constructor argument.
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of GlobalDrawingActionState)) As ExecuteStatus
            ' The thickness is written as given, with no range check. Picking the Text tool in
            ' ChangeShapeParametersAction later sets it back to 0.
            GlobalDrawingState.BorderThickness = p_actionState.State.BorderThickness
        End Function


    End Class
End Namespace
