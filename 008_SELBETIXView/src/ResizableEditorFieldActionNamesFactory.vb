Imports SELBETIX.Core.DrawingGenerals

''' <summary>
''' Each method maps a tool type to the action name for one stage of a drawing gesture. Any type
''' without a case gets an empty string, so callers must allow for that.
''' </summary>
Public Class ResizableEditorFieldActionNamesFactory
    Function StartDraw(ByVal Type As ToolTypes) As String
        Dim strctActionNames As String = String.Empty

        Select Case Type
            Case ToolTypes.Rectangle
                strctActionNames = "StartDrawRectangleAction"
            Case ToolTypes.Square
                strctActionNames = "StartDrawSquareAction"
            Case ToolTypes.Ellipse
                strctActionNames = "StartDrawEllipseAction"
            Case ToolTypes.Circle
                strctActionNames = "StartDrawCircleAction"
            ' Text is the only tool with a start name and no Draw or StopDraw name. For Text,
            ' the other two methods return an empty string.
            Case ToolTypes.Text
                strctActionNames = "InsertTextActionName"
            Case ToolTypes.Line
                strctActionNames = "StartDrawLineActionName"
        End Select

        Return strctActionNames
    End Function
    ''' <summary>
    ''' Covers the same shape types as StartDraw, minus Text. Keep the cases in step with
    ''' StartDraw and StopDraw when adding a tool.
    ''' </summary>
    Function Draw(ByVal Type As ToolTypes) As String
        Dim strctActionNames As String = String.Empty

        Select Case Type
            Case ToolTypes.Rectangle
                strctActionNames = "DrawRectangleAction"
            Case ToolTypes.Square
                strctActionNames = "DrawSquareAction"
            Case ToolTypes.Ellipse
                strctActionNames = "DrawEllipseAction"
            Case ToolTypes.Circle
                strctActionNames = "DrawCircleAction"
            Case ToolTypes.Line
                strctActionNames = "DrawLineActionName"
        End Select

        Return strctActionNames
    End Function
    Function StopDraw(ByVal Type As ToolTypes) As String
        Dim strctActionNames As String = String.Empty

        Select Case Type
            Case ToolTypes.Rectangle
                strctActionNames = "StopDrawRectangleAction"
            Case ToolTypes.Square
                strctActionNames = "StopDrawSquareAction"
            Case ToolTypes.Ellipse
                strctActionNames = "StopDrawEllipseAction"
            Case ToolTypes.Circle
                strctActionNames = "StopDrawCircleAction"
            Case ToolTypes.Line
                strctActionNames = "StopDrawLineActionName"
        End Select

        Return strctActionNames
    End Function
End Class
