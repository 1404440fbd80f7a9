' Begins drawing a rectangle. The generic start step first copies stroke, thickness and fill onto
' the current shape. Then the rectangle's top-left corner is pinned to PointStart and the
' rectangle is drawn into the editor window.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports SELBETIX.Core.Actions.ActionStates

''' <summary>
''' Start drawing rectangle action.
''' </summary>
Namespace Actions.EditorFieldActions
    Public Class StartDrawRectangleAction
        Inherits StartDrawShapeAction(Of RectangleState)

        Public ReadOnly Overrides Property Name As String
            Get
                Return ActionName
            End Get
        End Property

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "StartDrawRectangleAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of RectangleState))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of RectangleState)) As ExecuteStatus
            MyBase.ExecuteActionEvent(p_actionState)
            With p_actionState.State
                ' Only the corner is set here; width and height come later, for instance from
                ' DrawRectangleAction using PointStart and PointEnd.
                .RectangleObject.X_left = .PointStart.X
                .RectangleObject.Y_top = .PointStart.Y

                .RectangleObject.Draw(.EditorWindowControl)
            End With

        End Function
    End Class
End Namespace
