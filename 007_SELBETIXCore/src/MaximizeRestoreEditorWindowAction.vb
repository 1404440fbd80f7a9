' Toggles an editor window between maximized and normal, and brings a minimized window back to
' whichever of those two it had before. The choice rests on WindowState and, for a minimized
' window, on WindowPreviousState. The window control's Maximize and Restore do the actual
' resizing. It is a non-stack command, so the toggle is not added to undo history.
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

Public Class MaximizeRestoreEditorWindowAction
    Inherits Actions.NonStackCommandAction(Of ActionStates.EditorWindowState)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EditorWindowState)) As ExecuteStatus
        With p_actionState.State

            'Maximize the Window with Full Sizing for any kind if Window
            If .EditorWindowControl.WindowState = WindowGenerals.WindowStates.Minimized Then
                ' A previous state of Normal leads to Restore, and Maximized leads to Maximize.
                ' Any other previous state leaves the window minimized.
                If .EditorWindowControl.WindowPreviousState = WindowGenerals.WindowStates.Normal Then
                    .EditorWindowControl.Restore()
                ElseIf .EditorWindowControl.WindowPreviousState = WindowGenerals.WindowStates.Maximized Then
                    .EditorWindowControl.Maximize()
                End If
            ' Normal goes to Maximized and Maximized goes back to Normal, so repeated calls
            ' alternate between the two.
            ElseIf .EditorWindowControl.WindowState = WindowGenerals.WindowStates.Normal Then
                .EditorWindowControl.Maximize()
            ElseIf .EditorWindowControl.WindowState = WindowGenerals.WindowStates.Maximized Then
                .EditorWindowControl.Restore()
            End If

        End With
        ' DoneSuccess is returned whichever branch ran, even if none matched.
        Return ExecuteStatus.DoneSuccess
    End Function
#End Region

#Region "Properties"

#Region "BaseAction"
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
            Return "MaximizeRestoreEditorWindowAction"
        End Get
    End Property
#End Region
#End Region

End Class
