' Links shadow strength and fuzziness sliders and their text boxes to ShadowOpasity and
' ShadowFuzziness on a Model3dViewModel. Values reach the model through reset buttons, Enter,
' slider mouse-up and UpdateWhileDragged. Each write runs with LivePreview True, and the previous
' state is then put back. A header click collapses or expands the content panel.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SELBETIX.Core.ViewModels
Namespace Controls.Settings
Partial Public Class ShadowSettings
    Inherits VisibleControl
    ''' <summary>
    ''' This returns Nothing when the DataContext is not a Model3dViewModel.
    ''' </summary>
    Public ReadOnly Property Model() As Model3dViewModel
        Get
            Return TryCast(Me.DataContext, Model3dViewModel)
        End Get
    End Property
    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal X As Double, ByVal Y As Double, ByVal z As Double)
        MyBase.New()

        Me.InitializeComponent()

    End Sub

#Region "UIEvents"
    ''' <summary>
    ''' Because Show starts Visible, the first click collapses the panel.
    ''' </summary>
    Private Sub TextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If (Me.Show = System.Windows.Visibility.Visible) Then
            Me.Show = System.Windows.Visibility.Collapsed
        Else
            Me.Show = System.Windows.Visibility.Visible
        End If
        Me.ContentPanel.Visibility = Me.Show
    End Sub


    ''' <summary>
    ''' Resets strength to 0.2. The slider binding carries the new value to the slider
    ''' from the model.
    ''' </summary>
    Private Sub Strength_Click(sender As Object, e As System.Windows.RoutedEventArgs)


        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ShadowOpasity = 0.2
            Model.LivePreview = False
        Else
            Model.ShadowOpasity = 0.2
        End If
    End Sub

    ''' <summary>
    ''' Fuzziness resets to 20, with LivePreview forced on for the write and turned off again if it
    ''' was off.
    ''' </summary>
    Private Sub Fuzziness_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ShadowFuzziness = 20
            Model.LivePreview = False
        Else
            Model.ShadowFuzziness = 20
        End If
    End Sub

    Private Sub ValueText_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        ' Digits, commas, a single dot and a leading minus are allowed. "0.2" plus "5" passes, but
        ' "0.2" plus "." is blocked.
        Dim regex As New System.Text.RegularExpressions.Regex("^(\d|-)?(\d|,)*\.?\d*$")
        If Not regex.IsMatch(TryCast(sender, TextBox).Text + e.Text) Then
            e.Handled = True
        End If
    End Sub

    Private Sub ValueText_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Enter moves focus between the two boxes and commits both slider values. LivePreview then
        ' returns to its earlier state.
        If e.Key = Key.Enter Then
            If TryCast(sender, TextBox).Name = "StrengthText" Then
                FuzzinessText.Focusable = True
                FuzzinessText.Focus()
            Else
                StrengthText.Focusable = True
                StrengthText.Focus()
            End If

            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ShadowOpasity = Me.StrengthSlider.Value
            Model.ShadowFuzziness = Me.FuzzinessSlider.Value
            Model.LivePreview = live
        End If
    End Sub

    ''' <summary>
    ''' With LivePreview off, the binding writes nothing while dragging. The value
    ''' reaches the model here on mouse-up, and only while LivePreview is off.
    ''' </summary>
    Private Sub StrengthSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ShadowOpasity = Me.StrengthSlider.Value
            Model.LivePreview = False
        End If
    End Sub

    ''' <summary>
    ''' Fuzziness is written only while LivePreview is off, with LivePreview switched on just for
    ''' the write.
    ''' </summary>
    Private Sub FuzzinessSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ShadowFuzziness = Me.FuzzinessSlider.Value
            Model.LivePreview = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Each value change passes the slider and the model to UpdateWhileDragged.
    ''' </summary>
    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        UpdateWhileDragged(sender, Model)
    End Sub

End Class
End Namespace
