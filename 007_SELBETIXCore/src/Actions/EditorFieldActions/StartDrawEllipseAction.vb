' Begins an ellipse drag. After the base step, the ellipse's top-left corner is placed at the
' press point and the ellipse is drawn into the editor window. DrawEllipseAction can then resize
' and reposition it as the pointer moves.
Namespace Actions.EditorFieldActions

    Public Class StartDrawEllipseAction
        Inherits StartDrawShapeAction(Of ActionStates.EllipseState)

        Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EllipseState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EllipseState)) As ActionGenerals.ExecuteStatus
            MyBase.ExecuteActionEvent(p_actionState)

            With p_actionState.State
                'esta accion crea el objeto pero no lo selecciona, esto para que mientras se estan moviendo jalando no seleccione nada
                .EllipseObject.X_left = .PointStart.X
                .EllipseObject.Y_top = .PointStart.Y
                ' Draw is called once here; the later drag steps in DrawEllipseAction call Refresh
                ' on the same object rather than Draw.
                .EllipseObject.Draw(.EditorWindowControl)
            End With

        End Function

        Public Overrides ReadOnly Property Name() As String
            Get
                Return ActionName
            End Get
        End Property

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "StartDrawEllipseAction"
            End Get
        End Property
    End Class
End Namespace
