' Settings panel that moves the 3D camera through the Model3dViewModel held in DataContext. The
' reset buttons, Enter in a value box and releasing a slider all write to the model by switching
' LivePreview on around the write and then restoring it. The X slider maps to the model's X
' position, the Y slider to its Z position and the Z slider to its Y position. Every slider value
' change is also passed to UpdateWhileDragged.
Imports SELBETIX.Core.Helpers.Convert
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.ModelContainer
Imports System.Windows.Controls

Imports System.Drawing.Text
Imports System.Windows

Imports System.Windows.Input

Imports ColorPicker

Imports System.Windows.Media.Animation
Imports System.Text.RegularExpressions

Namespace Controls.SettingsView
Partial Public Class CameraPositionSettings
    Inherits SELBETIX.View.Controls.Settings.VisibleControl

    ''' <summary>
    ''' This parameterless constructor is required for the designer.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns Nothing when DataContext is not a Model3dViewModel, so the handlers that use it
    ''' expect a model to be attached.
    ''' </summary>
    Public ReadOnly Property Model() As Model3dViewModel
        Get
            Return TryCast(Me.DataContext, Model3dViewModel)
        End Get
    End Property

    Private Sub TextBlock_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' Each click on the header flips Show between Visible and Collapsed and applies it to
        ' ContentPanel, so the content folds and unfolds.
        If Show = System.Windows.Visibility.Visible Then
            Show = System.Windows.Visibility.Collapsed
        Else
            Show = System.Windows.Visibility.Visible
        End If
        ContentPanel.Visibility = Show
    End Sub

    Private Sub XCameraButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim viewModel = TryCast(Me.DataContext, Model3dViewModel)
        ' With live preview off, the reset is wrapped in a temporary LivePreview on and off so it
        ' still reaches the model; with it on, the reset is called directly.
        If Not viewModel.LivePreview Then
            viewModel.LivePreview = True
            viewModel.ToStartXCameraPosition()
            viewModel.LivePreview = False
        Else
            viewModel.ToStartXCameraPosition()
        End If

        ' The slider is then set from the model so that it shows the reset position.
        XAxisSlider.Value = viewModel.XCameraPositon
    End Sub


    Private Sub YCameraButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim viewModel = TryCast(Me.DataContext, Model3dViewModel)
        If Not viewModel.LivePreview Then
            viewModel.LivePreview = True
            ' The Y button resets the model's Z position and reads ZCameraPositon back into the Y
            ' slider, which matches the Y-to-Z slider mapping.
            viewModel.ToStartZCameraPosition()
            viewModel.LivePreview = False
        Else
            viewModel.ToStartZCameraPosition()
        End If

        YAxisSlider.Value = viewModel.ZCameraPositon


    End Sub

    Private Sub ZCameraButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim viewModel = TryCast(Me.DataContext, Model3dViewModel)
        If Not viewModel.LivePreview Then
            viewModel.LivePreview = True
            ' The Z button resets the model's Y position and reads it back into the Z slider.
            viewModel.ToStartYCameraPosition()
            viewModel.LivePreview = False
        Else
            viewModel.ToStartYCameraPosition()
        End If

        ZAxisSlider.Value = viewModel.YCameraPositon


    End Sub


    Private Sub ValueText_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = Windows.Input.Key.Enter Then
            ' Enter moves focus in the cycle X, Y, Z and back to X; any box not named XText or
            ' YText sends focus to XText.
            If TryCast(sender, TextBox).Name = "XText" Then
                YText.Focusable = True
                YText.Focus()
            ElseIf TryCast(sender, TextBox).Name = "YText" Then
                ZText.Focusable = True
                ZText.Focus()
            Else
                XText.Focusable = True
                XText.Focus()
            End If

            ' The model takes the values only while live preview is on, so it is raised for the
            ' writes and then put back as it was.
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            ' All three values come from the sliders, not from the text boxes, and they use the
            ' same axis swap as the sliders.
            Model.XCameraPositon = XAxisSlider.Value
            Model.ZCameraPositon = YAxisSlider.Value
            Model.YCameraPositon = ZAxisSlider.Value
            Model.LivePreview = live

        End If

    End Sub

    ''' <summary>
    ''' With live preview off, the model is written once, on button release, not on every move.
    ''' </summary>
    Private Sub XAxisSlider_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' If live preview is already on, this handler writes nothing.
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.XCameraPositon = XAxisSlider.Value
            Model.LivePreview = False
        End If
    End Sub

    Private Sub YAxisSlider_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Model.LivePreview Then

            Model.LivePreview = True
            Model.ZCameraPositon = YAxisSlider.Value
            Model.LivePreview = False
        End If
    End Sub

    Private Sub ZAxisSlider_MouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Model.LivePreview Then

            Model.LivePreview = True
            Model.YCameraPositon = ZAxisSlider.Value
            Model.LivePreview = False
        End If
    End Sub

    Private Sub ValueText_PreviewTextInput(ByVal sender As Object, ByVal e As System.Windows.Input.TextCompositionEventArgs)
        Dim regex = New Regex("^?[-\d](\d|-)?(\d|,)*\.?\d*$")
        ' The pattern is tested on the box's current text with the new input appended, so a
        ' keystroke that would make the whole text fail to match is dropped by marking the event
        ' handled.
        If Not regex.IsMatch(TryCast(sender, TextBox).Text & e.Text) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' Each value change is handed, together with the current model, to UpdateWhileDragged.
        UpdateWhileDragged(sender, Model)
    End Sub

End Class
End Namespace
