' Ends an ellipse drag and gives it undo and redo. Executing runs only the base stop step. Undo
' takes the ellipse's framework element off the editor's draw field panel, and Redo draws the
' ellipse into the editor again.
Imports System.Windows

Namespace Actions.EditorFieldActions
Public Class StopDrawEllipseAction
    Inherits StopDrawShapeAction(Of ActionStates.EllipseState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EllipseState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EllipseState)) As ActionGenerals.ExecuteStatus
        MyBase.ExecuteActionEvent(p_actionState)


        
        

    End Function

    'lo remueve del canvas
    Public Overrides Function Undo() As ActionGenerals.ExecuteStatus
        ' With no stored state, Undo and Redo do nothing.
        If Not ActionState Is Nothing Then
            Dim _frameworkObject As FrameworkElement = ActionState.State.EllipseObject.GetFrameworkObject()

            ' The Contains check lets Undo run even when the element is no longer on the panel,
            ' leaving the panel unchanged in that case.
            If ActionState.State.EditorWindowControl.DrawFieldPanel.Children.Contains(_frameworkObject) Then
                ActionState.State.EditorWindowControl.DrawFieldPanel.Children.Remove(_frameworkObject)
            End If

        End If

    End Function

    'lo mete en el canvas
    Public Overrides Function Redo() As ActionGenerals.ExecuteStatus
        If Not ActionState Is Nothing Then
            Dim _frameworkObject As FrameworkElement = ActionState.State.EllipseObject.GetFrameworkObject()
            'no lo agrega linea porque puede ser que mientras se deshace se elimine de la coleccion de Shapes en el lienzo

            With ActionState.State
                ' Redo uses the same Draw call that placed the ellipse when the drag started.
                .EllipseObject.Draw(.EditorWindowControl)
            End With
        End If
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "StopDrawEllipseAction"
        End Get
    End Property
End Class
End Namespace
