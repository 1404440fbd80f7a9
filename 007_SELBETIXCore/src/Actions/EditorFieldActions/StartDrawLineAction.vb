Namespace Actions.EditorFieldActions

''' <summary>
''' Starts a line drag by anchoring the new line at the press point and putting it on the canvas.
''' </summary>
Public Class StartDrawLineAction
    Inherits StartDrawShapeAction(Of ActionStates.LineState)


    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.LineState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.LineState)) As ActionGenerals.ExecuteStatus
        MyBase.ExecuteActionEvent(p_actionState)
        With p_actionState.State
            'esta accion crea el objeto pero no lo selecciona, esto para que mientras se estan moviendo jalando no seleccione nada
            .LineObject.X_left = .PointStart.X
            .LineObject.Y_top = .PointStart.Y
            ' Draw adds the line once here; the drag steps that follow only Refresh it.
            .LineObject.Draw(.EditorWindowControl)
        End With
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "StartDrawLineActionName"
        End Get
    End Property
End Class
End Namespace
