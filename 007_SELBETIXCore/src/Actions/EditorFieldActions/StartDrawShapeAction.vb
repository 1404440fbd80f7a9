' Shared base for the steps that start drawing any shape state, derived from
' NonStackCommandAction. Executing it copies the state's stroke brush, stroke thickness and fill
' onto ShapeObject. Subclasses such as StartDrawRectangleAction call it first and then position
' and draw their own shape.
Imports System.Windows.Controls
Imports SELBETIX.Core.Actions.ActionStates
Imports System.Windows

Namespace Actions.EditorFieldActions
    Public MustInherit Class StartDrawShapeAction(Of T As {New, CurrentShapeState})
        Inherits NonStackCommandAction(Of T)

        ''' <summary>
        ''' Nothing in this class changes this flag, so IsCanExecuteAction reports True.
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

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "StartDrawShapeAction"
            End Get
        End Property

        Public Sub New(ByVal actionStateValue As ActionState(Of T))
            MyBase.New(actionStateValue)
        End Sub

        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of T)) As ExecuteStatus
            With p_actionState.State
                ' When there is no shape object yet, the style copy is skipped instead of failing.
                If .ShapeObject IsNot Nothing Then
                    .ShapeObject.Stroke = .Stroke
                    .ShapeObject.StrokeThickness = .StrokeThickness
                    .ShapeObject.Fill = .Fill
                End If

            End With
        End Function
    End Class
End Namespace
