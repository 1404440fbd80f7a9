' Base for shape-dragging actions, holding the geometry they share. It computes a shape's size
' from the start and end points of a drag, can force equal sides, and finds the top-left corner
' when the drag runs left or up. Derived actions choose which helpers to call, always size first
' and then position, since the position helpers read the width and height already set.
Imports System.Windows

Namespace Actions.EditorFieldActions


    Public MustInherit Class DrawShapeAction(Of T As {New, ActionStates.CurrentShapeState})
        Inherits NonStackCommandAction(Of T)


        Sub New(ByVal actionStateValue As ActionState(Of T))
            MyBase.New(actionStateValue)

        End Sub

        Private canExecuteValue As Boolean = True

        ''' <summary>
        ''' Sets width and height to the absolute drag distances so that a drag in any direction
        ''' yields a positive size; a state with no shape object is left unchanged.
        ''' </summary>
        Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of T)) As ActionGenerals.ExecuteStatus
            With p_actionState.State
                If .ShapeObject IsNot Nothing Then
                    .ShapeObject.Width = Math.Abs(.PointEnd.X - .PointStart.X)
                    .ShapeObject.Height = Math.Abs(.PointEnd.Y - .PointStart.Y)
                End If
            End With
        End Function

        Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
            Get
                Return canExecuteValue
            End Get
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return ActionName
            End Get
        End Property

        Public Shared ReadOnly Property ActionName() As String
            Get
                Return "DrawShapeAction"
            End Get
        End Property

        ''' <summary>
        ''' The start point is the fixed corner. When the pointer is left of or above it, the left
        ''' or top edge is moved back by the width or height. Example: start (50,50), end (20,80)
        ''' and width 30 give (20,50).
        ''' </summary>
        Protected Function GetStartPosition(ByRef pointStart As Point, ByRef pointEnd As Point, ByVal shape As Shapes.Shape) As System.Windows.Point
            Dim _newPosition As New Point
            If (pointStart.X > pointEnd.X) Then
                _newPosition.X = pointStart.X - shape.Width
            Else
                _newPosition.X = pointStart.X
            End If

            If (pointStart.Y > pointEnd.Y) Then
                _newPosition.Y = pointStart.Y - shape.Height
            Else
                _newPosition.Y = pointStart.Y
            End If

            Return _newPosition
        End Function

        ''' <summary>
        ''' Uses the smaller drag distance for both sides so the shape fits inside the dragged box;
        ''' a 60 by 30 drag gives 30 by 30.
        ''' </summary>
        Protected Sub SetSidesEquilateralShape(ByRef p_actionState As ActionState(Of T))
            With p_actionState.State
                If .ShapeObject IsNot Nothing Then
                    Dim _actualWidth As Double = Math.Abs(.PointEnd.X - .PointStart.X)
                    Dim _actualHeight As Double = Math.Abs(.PointEnd.Y - .PointStart.Y)

                    If _actualWidth < _actualHeight Then
                        .ShapeObject.Width = _actualWidth
                        .ShapeObject.Height = _actualWidth
                    Else
                        .ShapeObject.Width = _actualHeight
                        .ShapeObject.Height = _actualHeight
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same rule as GetStartPosition, but the one side length is applied on both axes.
        ''' </summary>
        Protected Function GetStartPositionEquilateralShape(ByRef pointStart As Point, ByRef pointEnd As Point, ByRef width As Double) As System.Windows.Point
            Dim _newPosition As New Point
            If (pointStart.X > pointEnd.X) Then
                _newPosition.X = pointStart.X - width
            Else
                _newPosition.X = pointStart.X
            End If

            If (pointStart.Y > pointEnd.Y) Then
                _newPosition.Y = pointStart.Y - width
            Else
                _newPosition.Y = pointStart.Y
            End If

            Return _newPosition
        End Function

        Protected Sub SetShapeInitSizeAndPosition(ByVal shape As Shapes.Shape, ByRef pointStart As Point, ByRef pointEnd As Point)
            ' With Uniform stretch the shape is squared to its smaller side before positioning, so
            ' the offset uses the squared size.
            If shape.Stretch = System.Windows.Media.Stretch.Uniform Then
                shape.Width = Math.Min(shape.Width, shape.Height)
                shape.Height = shape.Width
            End If

            Dim _newPosition As Point = GetStartPosition(pointStart, pointEnd, shape)

            shape.X_left = _newPosition.X
            shape.Y_top = _newPosition.Y
        End Sub

    End Class
End Namespace
