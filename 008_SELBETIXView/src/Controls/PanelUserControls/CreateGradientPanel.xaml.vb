' Applies gradient settings that the user picks (direction, start and end colors, angle) by
' writing them to the shared GlobalDrawingState.GradientModel. After each change it runs a
' ChangeGradientBrush action. The action's parameter is built from the panel's DataContext rather
' than from the shared model.
Imports System.Windows.Controls
Imports SELBETIX.Core.DrawingGenerals
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.Actions.MenuActions
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports SELBETIX.Core

Namespace Controls.PanelUserControls

Partial Public Class CreateGradientPanel
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' action parameter value binding
    ''' </summary>
    Public Property ChangeGradientBrushlActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get
            ' Each read builds a new ActionState holding the DataContext as a GradientModel.
            ' TryCast leaves it Nothing if DataContext is some other type, and the setter discards
            ' any assigned value.
            Dim state = New ActionState(Of GlobalDrawingActionState)()
            state.State.CreatedGradientModel = TryCast(DataContext, GradientModel)
            Return state
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))
        End Set
    End Property

    ''' <summary>
    ''' method for executing action
    ''' </summary>
    Private Sub ChangeGradientBrushl()
        Dim action As IAction = Nothing
        ' The single-element array runs exactly one ChangeGradientBrush action. Its parameter is
        ' taken from the property at the moment of the call.
        For Each action In New IAction() {New ChangeGradientBrush(ChangeGradientBrushlActionParameter)}
            action.ExecuteAction()
            action = Nothing
        Next
    End Sub

    Private Sub horizontal_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        ' The three direction handlers each set exactly one of Horizontal, Vertical and Angle to
        ' True, so the shared model never keeps two directions at once.
        GlobalDrawingState.GradientModel.Horizontal = True
        GlobalDrawingState.GradientModel.Vertical = False
        GlobalDrawingState.GradientModel.Angle = False

        ChangeGradientBrushl()
    End Sub

    Private Sub vertical_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        GlobalDrawingState.GradientModel.Horizontal = False
        GlobalDrawingState.GradientModel.Vertical = True
        GlobalDrawingState.GradientModel.Angle = False

        ChangeGradientBrushl()
    End Sub

    Private Sub angle_Checked(sender As System.Object, e As System.Windows.RoutedEventArgs)
        GlobalDrawingState.GradientModel.Horizontal = False
        GlobalDrawingState.GradientModel.Vertical = False
        GlobalDrawingState.GradientModel.Angle = True

        ChangeGradientBrushl()
    End Sub

    Private Sub startColor_SelectColorChanged(c As System.Windows.Media.Color)
        ' The shared model is updated before the brush action runs, so the action sees the new
        ' value.
        GlobalDrawingState.GradientModel.StartColor = c

        ChangeGradientBrushl()
    End Sub

    Private Sub endColor_SelectColorChanged(c As System.Windows.Media.Color)
        GlobalDrawingState.GradientModel.EndColor = c

        ChangeGradientBrushl()
    End Sub

    Private Sub grAngle_ValueChaned(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' GrAngle takes the slider's new value unchanged.
        GlobalDrawingState.GradientModel.GrAngle = e.NewValue

        ChangeGradientBrushl()
    End Sub
End Class
End Namespace
