' Links three axis sliders and their text boxes to the scaling values of a Model3dViewModel taken
' from the DataContext. Values reach the model on Enter, on slider mouse-up, through the reset
' buttons, and through UpdateWhileDragged on every slider change. Each write runs with LivePreview
' set to True, and the earlier LivePreview value is put back afterwards. The X slider maps to
' XScaling, the Y slider to ZScaling and the Z slider to YScaling in every handler.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SELBETIX.Core.ViewModels
Namespace Controls.Settings
Partial Public Class ScaleSettings
    Inherits VisibleControl
    ''' <summary>
    ''' TryCast yields Nothing when the DataContext is unset or of another type, and the lookup runs
    ''' again on each access.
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
        XAxisSlider.Value = X
        YAxisSlider.Value = Y
        ZAxisSlider.Value = z

    End Sub

#Region "UIEvents"
    Private Sub TextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Show starts as Visible, so the first click collapses the content panel and the second
        ' click shows it again.
        If (Me.Show = System.Windows.Visibility.Visible) Then
            Me.Show = System.Windows.Visibility.Collapsed
        Else
            Me.Show = System.Windows.Visibility.Visible
        End If
        Me.ContentPanel.Visibility = Me.Show
    End Sub


    ''' <summary>
    ''' If LivePreview is off, it is switched on only for the reset call and then switched off
    ''' again.
    ''' </summary>
    Private Sub XScale_Click(sender As Object, e As System.Windows.RoutedEventArgs)


        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ToStartScalingX()
            Model.LivePreview = False
        Else
            Model.ToStartScalingX()

        End If
    End Sub

    ''' <summary>
    ''' The Z button calls ToStartScalingY, which fits the Z slider's tie to YScaling. The Y button
    ''' below calls ToStartScalingZ.
    ''' </summary>
    Private Sub ZScale_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ToStartScalingY()
            Model.LivePreview = False
        Else
            Model.ToStartScalingY()

        End If
    End Sub

    Private Sub YScale_Click(sender As Object, e As System.Windows.RoutedEventArgs)

        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ToStartScalingZ()
            Model.LivePreview = False
        Else

            Model.ToStartScalingZ()

        End If
    End Sub

    Private Sub ValueText_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        ' The text checked is the current text with the new input added at its end. "1,5" plus "."
        ' passes, but "1" plus "-" is blocked because a minus may only come first.
        Dim regex As New System.Text.RegularExpressions.Regex("^(\d|-)?(\d|,)*\.?\d*$")
        If Not regex.IsMatch(TryCast(sender, TextBox).Text + e.Text) Then
            e.Handled = True
        End If
    End Sub

    Private Sub ValueText_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        ' Focus cycles from X to Y to Z and back to X, and any other sender goes to X. Then all
        ' three slider values are committed together.
        If e.Key = Key.Enter Then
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

            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.XScaling = Me.XAxisSlider.Value
            Model.ZScaling = Me.YAxisSlider.Value
            Model.YScaling = Me.ZAxisSlider.Value
            Model.LivePreview = live
        End If
    End Sub

    Private Sub XAxisSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
        ' This acts only while LivePreview is off. With LockScale on, the other two sliders are
        ' reloaded from the model after the write.
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.XScaling = Me.XAxisSlider.Value
            If Model.LockScale Then
                YAxisSlider.Value = Model.ZScaling
                ZAxisSlider.Value = Model.YScaling
            End If

            Model.LivePreview = False
        End If
    End Sub

    Private Sub YAxisSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ZScaling = Me.YAxisSlider.Value
            If Model.LockScale Then
                XAxisSlider.Value = Model.XScaling
                ZAxisSlider.Value = Model.YScaling
            End If
            Model.LivePreview = False
        End If
    End Sub

    Private Sub ZAxisSlider_MouseLeftButtonUp(sender As Object, e As EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.YScaling = Me.ZAxisSlider.Value
            If Model.LockScale Then
                YAxisSlider.Value = Model.ZScaling
                XAxisSlider.Value = Model.XScaling
            End If

            Model.LivePreview = False
        End If
    End Sub

    ''' <summary>
    ''' With LockScale on, a Y or X slider at 2 pins Z to 2. For example, with Y at 2, dragging Z to
    ''' 1.5 sets it back to 2. The nested ValueChanged finds Z already at 2 and changes nothing.
    ''' </summary>
    Private Sub ZScaleSlider_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' Model is Nothing while the DataContext is not a Model3dViewModel.
        If Not Model Is Nothing Then
            If Model.LockScale Then
                If Me.YAxisSlider.Value = 2 Then
                    Me.ZAxisSlider.Value = 2
                Else
                    If Me.XAxisSlider.Value = 2 Then
                        Me.ZAxisSlider.Value = 2
                    End If
                End If

            End If
        End If
        Slider_ValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' The axis sliders are also loaded here, whenever the view model changes.
    ''' </summary>
    Private Sub DataContex_Changed(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        XAxisSlider.Value = Model.XScaling
        ZAxisSlider.Value = Model.YScaling
        YAxisSlider.Value = Model.ZScaling
    End Sub

#End Region

    ''' <summary>
    ''' The slider and the possibly-Nothing model go to UpdateWhileDragged on every value change.
    ''' </summary>
    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        UpdateWhileDragged(sender, Model)
    End Sub

End Class
End Namespace
