' Places a new editor window control in the content field's container and sets it up as a normal,
' active 440 by 400 window. Each new window starts 10 units right and down from the origin stored
' in ChildEditorWindowBeginDeltaPoint. That stored point is then overwritten, so the next call
' continues the cascade from this window. The same state object hands out index ids, increasing by
' one after each use, and the global WindowCounter goes up once per window.
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports System.Windows.Controls
Imports SELBETIX.Core.Windows
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.ViewModels.ToolsModels

Namespace Actions.MenuActions
Public Class NewEditorWindowAction
    Inherits NonStackCommandAction(Of ContentFieldState)

    ''' <summary>
    ''' The cascade step: each window's origin is this far right of, and the next constant this far
    ''' below, the previous stored origin.
    ''' </summary>
    Private Const WindowDefaultWindowLeftDelta As Double = 10
    Private Const WindowDefaultWindowTopDelta As Double = 10

    ''' <summary>
    ''' These values serve three roles: the size for the fit test, the window's minimum size, and
    ''' its starting size.
    ''' </summary>
    Private Const MinWindowDefaultWidth As Double = 440
    Private Const MinWindowDefaultHeight As Double = 400

    Protected ReadOnly Property DefaultWindowName() As String
        Get
            Return "New Window"
        End Get
    End Property

    Private canExecuteValue As Boolean = True


#Region "LifeCycle"

    Public Sub New(ByVal actionStateValue As ActionState(Of ContentFieldState))
        MyBase.New(actionStateValue)
    End Sub

#End Region


#Region "Execute Action"

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ContentFieldState)) As ActionGenerals.ExecuteStatus

        With p_actionState.State

            Dim leftOffSet As Double = .ChildEditorWindowBeginDeltaPoint.point.X + WindowDefaultWindowLeftDelta
            Dim topOffset As Double = .ChildEditorWindowBeginDeltaPoint.point.Y + WindowDefaultWindowTopDelta

            ' The fit test uses the 440 by 400 size that the window is given below.
            ' From last origin (300,200) the new origin is (310,210). In a 700-wide container, a
            ' 440-wide window would reach 750, so it starts again at (0,0).
            If leftOffSet + MinWindowDefaultWidth > .FieldContainer.ActualWidth Or _
               topOffset + MinWindowDefaultHeight > .FieldContainer.ActualHeight Then

                leftOffSet = 0
                topOffset = 0


            End If

            Canvas.SetLeft(.EditorWindowControl, leftOffSet)
            Canvas.SetTop(.EditorWindowControl, topOffset)
            ' A ZIndex of 1 places the window above container children that keep the default 0.
            Panel.SetZIndex(.EditorWindowControl, 1)

            ' The origin actually used is stored, including a reset to (0,0), so the next window
            ' cascades from here.
            .ChildEditorWindowBeginDeltaPoint.point.X = leftOffSet
            .ChildEditorWindowBeginDeltaPoint.point.Y = topOffset
            .EditorWindowControl.WindowState = WindowGenerals.WindowStates.Normal
            GlobalDrawingState.WindowCounter += 1
            .EditorWindowControl.WindowName = p_actionState.State.ChildEditorWindowName

            .EditorWindowControl.WindowTitle = p_actionState.State.ChildEditorWindowName
            ' The id is read before ChildEditorWindowIndexID is incremented below. The first
            ' window gets the current value, and the next window gets one more.
            .EditorWindowControl.IndexId = .ChildEditorWindowIndexID

            .EditorWindowControl.MinWindowWidth = MinWindowDefaultWidth
            .EditorWindowControl.MinWindowHeight = MinWindowDefaultHeight

            .EditorWindowControl.WindowWidth = MinWindowDefaultWidth
            .EditorWindowControl.WindowHeight = MinWindowDefaultHeight

            ' Activation and StoreRestoreStyle come after state, name and size are all set, so
            ' both see the final initial layout.
            .EditorWindowControl.ActivateWindow(True)
            .ChildEditorWindowIndexID += 1
            .EditorWindowControl.StoreRestoreStyle()

            '   Add to canvas lis
            .FieldContainer.Children.Add(.EditorWindowControl)
        End With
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
            Return "NewEditorWindowAction"
        End Get
    End Property
#End Region
#End Region

End Class
End Namespace
