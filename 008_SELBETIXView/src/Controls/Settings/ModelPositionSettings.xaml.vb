' Edits a model's X, Y and Z offsets through three unbound sliders, text entry, per-axis reset
' buttons and a collapsible panel. The sliders are seeded from the model when the DataContext
' changes. After that, offsets are written during mouse drags while live preview is on, on button
' release while it is off, and for all three axes on Enter. Each write made with preview off
' raises LivePreview only for that write.
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports SELBETIX.Core.ViewModels
Namespace Controls.Settings
Partial Public Class ModelPositionSettings
    Inherits VisibleControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property Model() As Model3dViewModel
        Get
            Return TryCast(DataContext, Model3dViewModel)
        End Get
    End Property

    Private Sub TextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Me.Show = Windows.Visibility.Visible Then
            Me.Show = Windows.Visibility.Collapsed
        Else
            Me.Show = Windows.Visibility.Visible
        End If
        Me.ContentPanel.Visibility = Me.Show

    End Sub

    Private Sub XButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Resets the X offset to zero. With live preview off, the flag is raised only for this
        ' write, so both branches leave LivePreview as it was. The Y and Z buttons follow the same
        ' pattern.
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.XOffset = 0
            Model.LivePreview = False
        Else
            Model.XOffset = 0
        End If

    End Sub

    Private Sub YButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.YOffset = 0
            Model.LivePreview = False
        Else
            Model.YOffset = 0
        End If


    End Sub

    Private Sub ZButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ZOffset = 0
            Model.LivePreview = False
        Else
            Model.ZOffset = 0
        End If

    End Sub

    Private Sub ValueText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ' Enter moves focus from X to Y to Z and back to X. Any box not named XText or YText
            ' sends focus to XText.
            If CType(sender, System.Windows.Controls.TextBox).Name = "XText" Then
                Me.YText.Focusable = True
                Me.YText.Focus()
            ElseIf CType(sender, System.Windows.Controls.TextBox).Name = "YText" Then
                Me.ZText.Focusable = True
                Me.ZText.Focus()
            Else
                Me.XText.Focusable = True
                Me.XText.Focus()
            End If
            ' All three offsets are then written from the slider values rather than parsed from
            ' the text, and LivePreview is put back to its saved value.
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.XOffset = Me.XAxisSlider.Value
            Model.YOffset = Me.YAxisSlider.Value
            Model.ZOffset = Me.ZAxisSlider.Value
            Model.LivePreview = live
        End If

    End Sub

    Private Sub XAxisSlider_MouseLeftButtonUp(sender As Object, e As System.EventArgs)
        ' Commits on release only when live preview is off, because with it on Slider_ValueChanged
        ' has already written each step of the drag.
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.XOffset = Me.XAxisSlider.Value
            Model.LivePreview = False
        End If

    End Sub

    Private Sub YAxisSlider_MouseLeftButtonUp(sender As Object, e As System.EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.YOffset = Me.YAxisSlider.Value
            Model.LivePreview = False
        End If

    End Sub

    Private Sub ZAxisSlider_MouseLeftButtonUp(sender As Object, e As System.EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ZOffset = Me.ZAxisSlider.Value
            Model.LivePreview = False
        End If

    End Sub

    Private Sub ValueText_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        ' Requires a first character that is a digit or minus, then an optional digit or minus,
        ' digits and commas, at most one dot and trailing digits. "12." plus "5" passes, while
        ' "12.5" plus "." fails.
        Dim re As New Regex("^?[-\d](\d|-)?(\d|,)*\.?\d*$")
        If Not re.IsMatch(CType(sender, System.Windows.Controls.TextBox).Text + e.Text) Then
            e.Handled = True
        End If

    End Sub

    Private Sub DataContex_Changed(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        ' Setting the sliders raises ValueChanged, but without mouse capture Slider_ValueChanged
        ' writes nothing back to the model.
        Me.XAxisSlider.Value = Model.XOffset
        Me.YAxisSlider.Value = Model.YOffset
        Me.ZAxisSlider.Value = Model.ZOffset

    End Sub

    ''' <summary>
    ''' With live preview on, a slider moved by the mouse writes its offset as it moves. The sliders
    ''' stay unbound, because some models read an offset back negated or scaled.
    ''' </summary>
    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' The Model check covers a DataContext of another type, and the capture check skips
        ' programmatic changes such as the seeding in DataContex_Changed.
        If Model IsNot Nothing AndAlso Model.LivePreview AndAlso CType(sender, System.Windows.Controls.Slider).IsMouseCaptureWithin Then
            If sender Is XAxisSlider Then Model.XOffset = e.NewValue
            If sender Is YAxisSlider Then Model.YOffset = e.NewValue
            If sender Is ZAxisSlider Then Model.ZOffset = e.NewValue
        End If
    End Sub

End Class
End Namespace
