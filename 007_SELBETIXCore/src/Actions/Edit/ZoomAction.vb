' Rescales the editor's drawing field by a zoom factor: zoom in multiplies the current scale, zoom
' out divides it, and reset returns it to 1.
Imports SELBETIX.Core.Constants

Namespace Actions.Edit
Public Class ZoomAction
    Inherits NonStackCommandAction(Of ActionStates.TransformEditorWindowState)


    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.TransformEditorWindowState))
        MyBase.New(actionStateValue)
    End Sub

    Private canExecuteValue As Boolean = True
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.TransformEditorWindowState)) As ActionGenerals.ExecuteStatus

        Dim _windowState As ActionStates.TransformEditorWindowState = p_actionState.State
        

        ' Only a positive factor is applied, which rules out division by zero and sign flips; with
        ' any other factor nothing happens, Reset included. Example: scale 1.5 and factor 2 give 3
        ' for zoom in and 0.75 for zoom out, and repeated steps compound.
        If (_windowState.ZoomFactor > 0) Then
            Select Case _windowState.ZoomType

                Case ActionGenerals.ZoomType.ZoomIn
                    _windowState.EditorWindowControl.ScaleDrawField(_windowState.EditorWindowControl.ScaleValue * _windowState.ZoomFactor)

                Case ActionGenerals.ZoomType.ZoomOut
                    _windowState.EditorWindowControl.ScaleDrawField(_windowState.EditorWindowControl.ScaleValue / _windowState.ZoomFactor)

                Case ActionGenerals.ZoomType.Reset
                    _windowState.EditorWindowControl.ScaleDrawField(1)
            End Select

        End If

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
            Return "Zoom"
        End Get
    End Property

   

End Class
End Namespace
