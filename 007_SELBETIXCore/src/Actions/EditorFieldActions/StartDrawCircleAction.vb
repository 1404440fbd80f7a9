' Names the start of circle drawing and otherwise reuses the ellipse start step unchanged: it only
' shadows ActionName and passes the ellipse state to the base constructor.
Imports SELBETIX.Core.Actions.ActionStates
Imports System.Windows
Imports System.Windows.Controls


Namespace Actions.EditorFieldActions
    Public Class StartDrawCircleAction
        Inherits StartDrawEllipseAction

        Public Shared Shadows ReadOnly Property ActionName() As String
            Get
                Return "StartDrawCircleAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of EllipseState))
            MyBase.New(actionStateValue)
        End Sub

    End Class

End Namespace
