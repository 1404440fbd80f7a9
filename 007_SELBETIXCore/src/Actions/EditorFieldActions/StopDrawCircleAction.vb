' Circle stop step that reuses the ellipse stop behaviour; it only shadows the shared ActionName
' and passes the ellipse state to the base constructor.
Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions.EditorFieldActions
    Public Class StopDrawCircleAction
        Inherits StopDrawEllipseAction

        Public Shared Shadows ReadOnly Property ActionName() As String
            Get
                Return "StopDrawCircleAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of EllipseState))
            MyBase.New(actionStateValue)
        End Sub

    End Class
End Namespace
