' Square start step that inherits all behaviour from the rectangle start step. Its inherited Name
' still returns StartDrawRectangleAction.ActionName, because Shadows applies only when ActionName
' is reached through this type.
Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions.EditorFieldActions
    Public Class StartDrawSquareAction
        Inherits StartDrawRectangleAction

        Public Shared Shadows ReadOnly Property ActionName() As String
            Get
                Return "StartDrawSquareAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of RectangleState))
            MyBase.New(actionStateValue)
        End Sub

    End Class
End Namespace
