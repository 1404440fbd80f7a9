' Square stop step with all behaviour inherited from the rectangle stop step. The inherited Name
' still returns StopDrawRectangleAction.ActionName.
Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions.EditorFieldActions
    Public Class StopDrawSquareAction
        Inherits StopDrawRectangleAction

        Public Shared Shadows ReadOnly Property ActionName() As String
            Get
                Return "StopDrawSquareAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of RectangleState))
            MyBase.New(actionStateValue)
        End Sub

    End Class
End Namespace
