' Code-behind for a collapsible panel that sets the camera rotation of the Model3dViewModel in the
' DataContext through three sliders, three text boxes and three buttons that call the model's
' ToStart methods. Each control is crossed onto a different model angle: the X slider and X button
' act on the Z angle, Y acts on X, and Z acts on Y. DataContex_Changed reads the model back the
' same way. Values are pushed on slider release, on Enter or on a button click, with LivePreview
' switched on around each assignment.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.Helpers
Imports System.Text.RegularExpressions

Namespace Controls.Settings
    Partial Public Class CameraRotationSettings
        Inherits VisibleControl

        ''' <summary>
        ''' Toggles the panel: Visible becomes Collapsed and any other state becomes Visible, and
        ''' the result is then applied to ContentPanel.
        ''' </summary>
        Private Sub TextBlock_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
            If Show = Windows.Visibility.Visible Then
                Show = Windows.Visibility.Collapsed
            Else
                Show = Windows.Visibility.Visible
            End If

            ContentPanel.Visibility = Show
        End Sub

        ''' <summary>
        ''' This is Nothing when the DataContext is not a Model3dViewModel, and every handler below
        ''' dereferences it without a check.
        ''' </summary>
        Public ReadOnly Property Model As Model3dViewModel
            Get
                Return TryCast(DataContext, Model3dViewModel)
            End Get
        End Property

        ''' <summary>
        ''' With live preview off, the ToStart call is wrapped in a temporary LivePreview = True, so
        ''' it is made with live preview enabled and then set back to False; with live preview on,
        ''' the call runs directly.
        ''' </summary>
        Private Sub ZCamera_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ToStartYCameraRotationg()
                Model.LivePreview = False
            Else
                Model.ToStartYCameraRotationg()
            End If
        End Sub

        Private Sub XCamera_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ToStartZCameraRotationg()
                Model.LivePreview = False
            Else
                Model.ToStartZCameraRotationg()
            End If
        End Sub

        Private Sub YCamera_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ToStartXCameraRotationg()
                Model.LivePreview = False
            Else
                Model.ToStartXCameraRotationg()
            End If
        End Sub

        Private Sub ValueText_PreviewTextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs)
            ' The regex is tested against the text the box would hold after this keystroke, which
            ' is the current text plus the typed characters. On a mismatch the input is marked
            ' handled and never reaches the box.
            Dim regex = New Regex("^?[-\d](\d|-)?(\d|,)*\.?\d*$")
            If Not regex.IsMatch((TryCast(sender, TextBox).Text & e.Text)) Then
                e.Handled = True
            End If
            ContentPanel.Focusable = False
        End Sub

        Private Sub YCameraText_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
            Try
                ' Integer.Parse throws on empty text, a lone minus, decimals or group commas, and
                ' the empty Catch leaves such text as typed. A positive result such as 5 is
                ' replaced by "0". That change raises this handler again, which parses 0 and
                ' stops.
                Dim number As Integer = Integer.Parse((TryCast(sender, TextBox).Text))
                If number > 0 Then
                    TryCast(sender, TextBox).Text = CStr(0)
                End If
            Catch ex As Exception
            End Try
        End Sub

        Private Sub ValueText_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
            If e.Key = Key.Enter Then
                ' Enter moves focus from X to Y to Z and back to X; a box with any other name
                ' sends focus to X.
                If (TryCast(sender, TextBox)).Name = "XCameraText" Then
                    YCameraText.Focusable = True
                    YCameraText.Focus()
                ElseIf (TryCast(sender, TextBox)).Name = "YCameraText" Then
                    ZCameraText.Focusable = True
                    ZCameraText.Focus()
                Else
                    XCameraText.Focusable = True
                    XCameraText.Focus()
                End If

                ' All three slider values, not the text, are pushed with live preview forced on.
                ' The earlier LivePreview value is then restored, whereas the slider handlers
                ' always set it back to False.
                Dim live As Boolean = Model.LivePreview
                Model.LivePreview = True
                Model.ZAngleCamera = XAxisSlider.Value
                Model.XAngleCamera = YAxisSlider.Value
                Model.YAngleCamera = ZAxisSlider.Value
                Model.LivePreview = live
            End If
        End Sub

        ''' <summary>
        ''' This runs on mouse release; with live preview off, dragging sends nothing until then. With
        ''' live preview on, nothing is sent from here.
        ''' </summary>
        Private Sub XAxisSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.ZAngleCamera = XAxisSlider.Value
                Model.LivePreview = False
            End If
        End Sub

        Private Sub YAxisSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.XAngleCamera = YAxisSlider.Value
                Model.LivePreview = False
            End If
        End Sub

        Private Sub ZAxisSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
            If Not Model.LivePreview Then
                Model.LivePreview = True
                Model.YAngleCamera = ZAxisSlider.Value
                Model.LivePreview = False
            End If
        End Sub

        Private Sub DataContex_Changed(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
            ' This mirrors the crossed mapping used when pushing, so each slider shows the model
            ' angle it drives.
            ZAxisSlider.Value = Model.YAngleCamera
            YAxisSlider.Value = Model.XAngleCamera
            XAxisSlider.Value = Model.ZAngleCamera
        End Sub

        Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
            UpdateWhileDragged(sender, Model)
        End Sub

    End Class
End Namespace
