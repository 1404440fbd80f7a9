' Maps a drawing tool type to the action-name string for each drawing phase: start, ongoing draw
' and stop. Each method chooses by tool in a Select Case and returns String.Empty for any type it
' does not list.
Imports SELBETIX.Core.DrawingGenerals

Public Class ResizableEditorFieldActionNamesFactory
    Function StartDraw(ByVal Type As ToolTypes) As String
        Dim actionName As String = String.Empty

        ' Text appears only in this method, mapped to an insert-text action, so StartDraw is the
        ' only phase with a name for Text.
        Select Case Type
            Case ToolTypes.Rectangle
                actionName = "StartDrawRectangleAction"
            Case ToolTypes.Square
                actionName = "StartDrawSquareAction"
            Case ToolTypes.Ellipse
                actionName = "StartDrawEllipseAction"
            Case ToolTypes.Circle
                actionName = "StartDrawCircleAction"
            Case ToolTypes.Text
                actionName = "InsertTextActionName"
            ' The Line and Text names end in "ActionName" while the shape names end in "Action",
            ' so callers must match these exact strings.
            Case ToolTypes.Line
                actionName = "StartDrawLineActionName"
        End Select

        Return actionName
    End Function
    ''' <summary>
    ''' Covers Rectangle, Square, Ellipse, Circle and Line; Draw(ToolTypes.Text) returns an empty
    ''' string.
    ''' </summary>
    Function Draw(ByVal Type As ToolTypes) As String
        Dim actionName As String = String.Empty

        Select Case Type
            Case ToolTypes.Rectangle
                actionName = "DrawRectangleAction"
            Case ToolTypes.Square
                actionName = "DrawSquareAction"
            Case ToolTypes.Ellipse
                actionName = "DrawEllipseAction"
            Case ToolTypes.Circle
                actionName = "DrawCircleAction"
            Case ToolTypes.Line
                actionName = "DrawLineActionName"
        End Select

        Return actionName
    End Function
    Function StopDraw(ByVal Type As ToolTypes) As String
        Dim actionName As String = String.Empty

        Select Case Type
            Case ToolTypes.Rectangle
                actionName = "StopDrawRectangleAction"
            Case ToolTypes.Square
                actionName = "StopDrawSquareAction"
            Case ToolTypes.Ellipse
                actionName = "StopDrawEllipseAction"
            Case ToolTypes.Circle
                actionName = "StopDrawCircleAction"
            Case ToolTypes.Line
                actionName = "StopDrawLineActionName"
        End Select

        Return actionName
    End Function
End Class
