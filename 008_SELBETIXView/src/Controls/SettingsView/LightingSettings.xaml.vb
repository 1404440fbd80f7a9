' Code-behind for the collapsible lighting panel, which moves the light of the Model3dViewModel in
' the DataContext along X, Y and Z. Sliders, text boxes and buttons map straight to the matching
' XLightCamera, YLightCamera and ZLightCamera values and ToStart calls. Values reach the model on
' slider release, on Enter in a text box or on a button click. Each time, LivePreview is switched
' on for the assignment and then restored.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.View.Controls.Settings
Imports System.Text.RegularExpressions

Namespace Controls.SettingsView
    Partial Public Class LightingSettings
        Inherits VisibleControl

        ''' <summary>
        ''' Visible becomes Collapsed, and anything else becomes Visible.
        ''' </summary>
        Private Sub TextBlock_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
            If Show = Windows.Visibility.Visible Then
                Show = Windows.Visibility.Collapsed
            Else
                Show = Windows.Visibility.Visible
            End If
            ContentPanel.Visibility = Show
        End Sub

        Public ReadOnly Property Model As Model3dViewModel
            Get
                Return TryCast(DataContext, Model3dViewModel)
            End Get
        End Property

        ''' <summary>
        ''' This acts only when live preview is off; the release then pushes the final slider value
        ''' in one temporary LivePreview = True assignment.
        ''' </summary>
        Private Sub XlightSlider_MouseUp(ByVal sender As Object, ByVal e As EventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.XLightCamera = XLightSlider.Value
                Model.LivePreview = False
            End If
        End Sub

        Private Sub YlightSlider_MouseUp(ByVal sender As Object, ByVal e As EventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.YLightCamera = YLightSlider.Value
                Model.LivePreview = False
            End If
        End Sub

        Private Sub ZlightSlider_MouseUp(ByVal sender As Object, ByVal e As EventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ZLightCamera = ZLightSlider.Value
                Model.LivePreview = False
            End If
        End Sub

        Private Sub ValueText_PreviewTextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs)
            ' The leading digit or minus is optional, so a would-be text of "." matches and is
            ' accepted, as does "-12,5.3". A text of "1a" fails, and the keystroke is swallowed.
            Dim regex = New Regex("^(\d|-)?(\d|,)*\.?\d*$")
            If Not regex.IsMatch((TryCast(sender, TextBox).Text & e.Text)) Then
                e.Handled = True
            End If
        End Sub

        Private Sub ValueText_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
            If e.Key = Key.Enter Then
                ' Focus cycles from XText to YText to ZText and back to XText; any other sender
                ' sends focus to XText.
                If (TryCast(sender, TextBox)).Name = "XText" Then
                    YText.Focusable = True
                    YText.Focus()
                ElseIf (TryCast(sender, TextBox)).Name = "YText" Then
                    ZText.Focusable = True
                    ZText.Focus()
                Else
                    XText.Focusable = True
                    XText.Focus()
                End If

                ' All three slider values are pushed with live preview forced on, and then
                ' whatever LivePreview held before is put back, so Enter never leaves that setting
                ' changed.
                Dim live As Boolean = Model.LivePreview
                Model.LivePreview = True
                Model.ZLightCamera = ZLightSlider.Value
                Model.YLightCamera = YLightSlider.Value
                Model.XLightCamera = XLightSlider.Value
                Model.LivePreview = live
            End If
        End Sub

        ''' <summary>
        ''' Each ToStart call runs with LivePreview on; when it was off, it is switched on only
        ''' around the call and set back to False.
        ''' </summary>
        Private Sub XLight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ToStartXCameraLight()
                Model.LivePreview = False
            Else
                Model.ToStartXCameraLight()
            End If
        End Sub

        Private Sub YLight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ToStartYCameraLight()
                Model.LivePreview = False
            Else
                Model.ToStartYCameraLight()
            End If
        End Sub

        Private Sub ZLight_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ToStartZCameraLight()
                Model.LivePreview = False
            Else
                Model.ToStartZCameraLight()
            End If
        End Sub

        Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
            ' Updates during a drag are delegated to UpdateWhileDragged in the base class.
            UpdateWhileDragged(sender, Model)
        End Sub

    End Class
End Namespace
