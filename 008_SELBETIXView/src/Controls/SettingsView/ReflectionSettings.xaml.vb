' Code-behind for the reflection settings panel. It reads the Model3dViewModel from the
' DataContext and copies slider values into the model's reflection strength, mask start and end
' points, mask offsets and mask rotation. Each direct write made here happens while LivePreview is
' True. Where a handler found the flag False, it sets it back afterwards, so Enter, a slider
' release or a reset click still reaches the model when live preview is off. Text boxes filter
' typed characters against a numeric pattern, and clicking a header text shows or hides the
' content panel.
Imports System.Windows.Controls.Primitives
Imports SELBETIX.View.Controls.Settings
Imports System.Windows.Media.Effects
Imports System.ComponentModel
Imports SELBETIX.Core.Imaging
Imports System.Text.RegularExpressions
Imports System.Windows.Media.Animation
Imports SELBETIX.Core.ViewModels

Namespace Controls.SettingsView
''' <summary>
''' Reflection section of the settings panel. With live preview on, the sliders write the model as
''' they move; with it off, the model changes only on slider release, on Enter in a text box, or on
''' a reset click.
''' </summary>
Public Class ReflectionSettings

    ''' <summary>
    ''' Returns Nothing when DataContext is not a Model3dViewModel. The key, mouse-up, click and
    ''' value-changed handlers dereference it without a check, so the DataContext must be set before
    ''' any of them runs.
    ''' </summary>
    Public ReadOnly Property Model() As Model3dViewModel
        Get
            Return TryCast(DataContext, Model3dViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Flips Show between Visible and Collapsed and applies it to ContentPanel. A Show of Hidden
    ''' counts as not Visible, so the first click after it makes the panel Visible.
    ''' </summary>
    Private Sub TextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Show = Visibility.Visible Then
            Show = Visibility.Collapsed
        Else
            Show = Visibility.Visible
        End If
        ContentPanel.Visibility = Show
    End Sub


    Private Sub ValueText_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ' Setting Focusable first lets Focus succeed, and keyboard focus leaves the text box.
            ' The value written next comes from the slider, not from the text box's own text.
            ReflectionStrength.Focusable = True
            ReflectionStrength.Focus()
            ' The model is written only while LivePreview is True, so the flag is raised for the
            ' write and then put back as it was, on or off.
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ReflectionStrength = RStrengthSlider.Value
            Model.LivePreview = live
        End If
    End Sub
    Private Sub ReflectionMaskStartPoint_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ReflectionMaskStartPoint.Focusable = True
            ReflectionMaskStartPoint.Focus()
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            ' The two sliders supply X and Y separately and are joined into one Point. Either part
            ' alone never reaches the model.
            Model.ReflectionMaskStartPoint = New Point(ReflectionMaskStartPointSliderX.Value, ReflectionMaskStartPointSliderY.Value)
            Model.LivePreview = live
        End If
    End Sub
    Private Sub ReflectionMaskEndPoint_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ReflectionMaskEndPoint.Focusable = True
            ReflectionMaskEndPoint.Focus()
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ReflectionMaskEndPoint = New Point(ReflectionMaskEndPointSliderX.Value, ReflectionMaskEndPointSliderY.Value)
            Model.LivePreview = live
        End If
    End Sub
    Private Sub ReflectionMaskVisibleOffset_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ReflectionMaskVisibleOffset.Focusable = True
            ReflectionMaskVisibleOffset.Focus()
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ReflectionMaskVisibleOffset = ReflectionMaskVisibleOffsetSlider.Value
            Model.LivePreview = live
        End If
    End Sub
    Private Sub ReflectionMaskInvisibleOffset_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ReflectionMaskInvisibleOffset.Focusable = True
            ReflectionMaskInvisibleOffset.Focus()
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ReflectionMaskInvisibleOffset = ReflectionMaskInvisibleOffsetSlider.Value
            Model.LivePreview = live
        End If
    End Sub
    Private Sub ReflectionMaskRotate_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ReflectionMaskRotate.Focusable = True
            ReflectionMaskRotate.Focus()
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ReflectionMaskRotate = ReflectionMaskRotateSlider.Value
            Model.LivePreview = live
        End If
    End Sub

    Private Sub ValueText_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        ' Accepts an optional leading digit or minus, then digits and commas, at most one dot,
        ' then digits. For example, "-1,5.25" passes, "--" fails because a minus may only come
        ' first, and "1.2.3" fails on the second dot.
        Dim _Regex As Regex = New Regex("^(\d|-)?(\d|,)*\.?\d*$")
        ' The check runs on the current text with the new input appended at its end. For example,
        ' "12" plus "a" gives "12a", which fails, so the event is marked handled and the character
        ' is dropped.
        If Not _Regex.IsMatch(TryCast(sender, TextBox).Text + e.Text) Then
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Fires when the mouse button is released, so a drag changes only the slider and the model
    ''' gets one write at the end. Nothing is written while LivePreview is already True.
    ''' </summary>
    Private Sub RStrengthSlider_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionStrength = RStrengthSlider.Value
            Model.LivePreview = False
        End If
    End Sub
    ''' <summary>
    ''' Same release logic as for strength, with the start point built from the X and Y sliders at
    ''' the moment of release.
    ''' </summary>
    Private Sub ReflectionMaskStartPointSlider_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskStartPoint = New Point(ReflectionMaskStartPointSliderX.Value, ReflectionMaskStartPointSliderY.Value)
            Model.LivePreview = False
        End If
    End Sub
    Private Sub ReflectionMaskEndPointSlider_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskEndPoint = New Point(ReflectionMaskEndPointSliderX.Value, ReflectionMaskEndPointSliderY.Value)
            Model.LivePreview = False
        End If
    End Sub
    Private Sub ReflectionMaskVisibleOffsetSlider_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskVisibleOffset = ReflectionMaskVisibleOffsetSlider.Value
            Model.LivePreview = False
        End If
    End Sub
    Private Sub ReflectionMaskInvisibleOffsetSlider_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskInvisibleOffset = ReflectionMaskInvisibleOffsetSlider.Value
            Model.LivePreview = False
        End If
    End Sub
    ''' <summary>
    ''' When LivePreview is already True on release, this handler writes nothing and the flag stays
    ''' on.
    ''' </summary>
    Private Sub ReflectionMaskRotateSlider_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskRotate = ReflectionMaskRotateSlider.Value
            Model.LivePreview = False
        End If

    End Sub

    ''' <summary>
    ''' The reset writes 0.3 in both branches. Only the off branch raises LivePreview for the write
    ''' and then returns it to False.
    ''' </summary>
    Private Sub ReflectionStrength_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionStrength = 0.3
            Model.LivePreview = False
        Else
            Model.ReflectionStrength = 0.3
        End If
    End Sub
    ''' <summary>
    ''' Resets the start point to x 0.5, y 0. Together with the end point reset to x 0.5, y 1, this
    ''' gives a vertical line through the middle.
    ''' </summary>
    Private Sub ReflectionMaskStartPoint_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskStartPoint = New Point(0.5, 0)
            Model.LivePreview = False
        Else
            Model.ReflectionMaskStartPoint = New Point(0.5, 0)
        End If
    End Sub
    Private Sub ReflectionMaskEndPoint_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskEndPoint = New Point(0.5, 1)
            Model.LivePreview = False
        Else
            Model.ReflectionMaskEndPoint = New Point(0.5, 1)
        End If
    End Sub
    ''' <summary>
    ''' The visible offset resets to 0 while the invisible offset below resets to 1, so the defaults
    ''' sit at opposite ends.
    ''' </summary>
    Private Sub ReflectionMaskVisibleOffset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskVisibleOffset = 0
            Model.LivePreview = False
        Else
            Model.ReflectionMaskVisibleOffset = 0
        End If
    End Sub
    Private Sub ReflectionMaskInvisibleOffset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskInvisibleOffset = 1
            Model.LivePreview = False
        Else
            Model.ReflectionMaskInvisibleOffset = 1
        End If
    End Sub
    ''' <summary>
    ''' Rotation resets to 0. As with the other resets, the slider itself is not touched here.
    ''' </summary>
    Private Sub ReflectionMaskRotate_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If Model.LivePreview = False Then
            Model.LivePreview = True
            Model.ReflectionMaskRotate = 0
            Model.LivePreview = False
        Else
            Model.ReflectionMaskRotate = 0
        End If
    End Sub

    ''' <summary>
    ''' Passes the sliding control and the current model to UpdateWhileDragged on every value
    ''' change, including changes made by dragging or by code.
    ''' </summary>
    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        UpdateWhileDragged(sender, Model)
    End Sub
End Class
End Namespace
