' Lets the user choose the pen tip shape by running a ChangePensilShapeTip action when a shape
' option is checked. Each checked handler calls a matching Select method. That method builds the
' action from a read-only-in-effect property, and the property creates a fresh ActionState whose
' SelectedPensilShapeTip holds one PensilShapeTips value. The five shapes are Point, BevelToLeft,
' BevelToRight, Vertical and Horizontal, and each has its own handler, method and property.
Imports System.Windows.Controls
Imports SELBETIX.Core.DrawingGenerals
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.Actions.MenuActions
Imports SELBETIX.Core

Namespace Controls.PanelUserControls


Partial Public Class PenPanel
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' action parameter value binding
    ''' </summary>
    Public Property SelectPointParameter() As ActionState(Of GlobalDrawingActionState)
        Get
            ' Each read returns a new ActionState, so callers never share or change a stored
            ' instance. The setter ignores any assigned value.
            Dim state = New ActionState(Of GlobalDrawingActionState)()
            state.State.SelectedPensilShapeTip = PensilShapeTips.Point
            Return state
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))
        End Set
    End Property

    ''' <summary>
    ''' action parameter value binding
    ''' </summary>
    Public Property SelectBevelToLeftParameter() As ActionState(Of GlobalDrawingActionState)
        Get
            ' Same pattern as the Point parameter, but it carries BevelToLeft.
            Dim state = New ActionState(Of GlobalDrawingActionState)()
            state.State.SelectedPensilShapeTip = PensilShapeTips.BevelToLeft
            Return state
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))
        End Set
    End Property

    ''' <summary>
    ''' action parameter value binding
    ''' </summary>
    Public Property SelectBevelToRightParameter() As ActionState(Of GlobalDrawingActionState)
        Get
            ' Same pattern as the Point parameter, but it carries BevelToRight.
            Dim state = New ActionState(Of GlobalDrawingActionState)()
            state.State.SelectedPensilShapeTip = PensilShapeTips.BevelToRight
            Return state
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))
        End Set
    End Property

    ''' <summary>
    ''' action parameter value binding
    ''' </summary>
    Public Property SelectVerticalActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get
            ' Same pattern as the Point parameter, but it carries Vertical.
            Dim state = New ActionState(Of GlobalDrawingActionState)()
            state.State.SelectedPensilShapeTip = PensilShapeTips.Vertical
            Return state
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))
        End Set
    End Property

    ''' <summary>
    ''' action parameter value binding
    ''' </summary>
    Public Property SelectHorizontalActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get
            ' Same pattern as the Point parameter, but it carries Horizontal.
            Dim state = New ActionState(Of GlobalDrawingActionState)()
            state.State.SelectedPensilShapeTip = PensilShapeTips.Horizontal
            Return state
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))
        End Set
    End Property

    ''' <summary>
    ''' method for executing action
    ''' </summary>
    Private Sub SelectPoint()
        Dim action As IAction = Nothing
        ' The single-element array runs exactly one ChangePensilShapeTip action, built from a
        ' freshly read parameter.
        For Each action In New IAction() {New ChangePensilShapeTip(SelectPointParameter)}
            action.ExecuteAction()
            action = Nothing
        Next
    End Sub

    ''' <summary>
    ''' method for executing action
    ''' </summary>
    Private Sub SelectBevelToLeft()
        Dim action As IAction = Nothing
        ' Runs one ChangePensilShapeTip action with the BevelToLeft parameter.
        For Each action In New IAction() {New ChangePensilShapeTip(SelectBevelToLeftParameter)}
            action.ExecuteAction()
            action = Nothing
        Next
    End Sub

    ''' <summary>
    ''' method for executing action
    ''' </summary>
    Private Sub SelectBevelToRight()
        Dim action As IAction = Nothing
        ' Runs one ChangePensilShapeTip action with the BevelToRight parameter.
        For Each action In New IAction() {New ChangePensilShapeTip(SelectBevelToRightParameter)}
            action.ExecuteAction()
            action = Nothing
        Next
    End Sub

    ''' <summary>
    ''' method for executing action
    ''' </summary>
    Private Sub SelectVertical()
        Dim action As IAction = Nothing
        ' Runs one ChangePensilShapeTip action with the Vertical parameter.
        For Each action In New IAction() {New ChangePensilShapeTip(SelectVerticalActionParameter)}
            action.ExecuteAction()
            action = Nothing
        Next
    End Sub

    ''' <summary>
    ''' method for executing action
    ''' </summary>
    Private Sub SelectHorizontal()
        Dim action As IAction = Nothing
        ' Runs one ChangePensilShapeTip action with the Horizontal parameter.
        For Each action In New IAction() {New ChangePensilShapeTip(SelectHorizontalActionParameter)}
            action.ExecuteAction()
            action = Nothing
        Next
    End Sub


    Private Sub Point_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' This runs only on Checked, not on Unchecked, so a tip is applied when its option is
        ' selected and nothing runs when the option is cleared.
        SelectPoint()
    End Sub

    Private Sub BevelToLeft_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        SelectBevelToLeft()
    End Sub

    Private Sub BevelToRight_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        SelectBevelToRight()
    End Sub

    Private Sub Vertical_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        SelectVertical()
    End Sub

    Private Sub HorizontalTT_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' The handler is named HorizontalTT_Checked, unlike the others, so markup that wires it
        ' must use this exact name.
        SelectHorizontal()
    End Sub
End Class
End Namespace
