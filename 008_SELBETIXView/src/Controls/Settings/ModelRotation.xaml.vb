' Edits a model's rotation through three unbound sliders, text entry, per-axis reset buttons and a
' collapsible panel, using a crosswise mapping. XAxisSlider drives ZAngleModel, YAxisSlider drives
' XAngleModel and ZAxisSlider drives YAngleModel, and the x, y and z buttons reset Z, X and Y
' respectively. Angles are written on slider release with live preview off, for all three axes on
' Enter, and during drags through UpdateWhileDragged. Each write made with preview off raises
' LivePreview only for that write.
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports SELBETIX.Core.ViewModels

Namespace Controls.Settings
Partial Public Class ModelRotation
    Inherits VisibleControl

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()


    End Sub

    Private Sub TextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If Me.Show = Windows.Visibility.Visible Then
            Me.Show = Windows.Visibility.Collapsed
        Else
            Me.Show = Windows.Visibility.Visible
        End If
        Me.ContentPanel.Visibility = Me.Show

    End Sub

    Private Sub xButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The x button resets the Z rotation, which matches the axis that XAxisSlider drives.
        ' LivePreview ends as it started in both branches.
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ToStartZModelRotationg()
            Model.LivePreview = False
        Else
            Model.ToStartZModelRotationg()
        End If
    End Sub

    Private Sub yButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ToStartXModelRotationg()
            Model.LivePreview = False
        Else
            Model.ToStartXModelRotationg()
        End If

    End Sub

    Private Sub zButton_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ToStartYModelRotationg()
            Model.LivePreview = False
        Else
            Model.ToStartYModelRotationg()
        End If

    End Sub

    Private Sub ValueText_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        ' A digit or minus must come first, and at most one dot is allowed. The new input is
        ' tested as if appended to the end of the current text, so "45" plus "." passes and "4.5"
        ' plus "." is blocked.
        Dim re As New Regex("^?[-\d](\d|-)?(\d|,)*\.?\d*$")
        If Not re.IsMatch(CType(sender, System.Windows.Controls.TextBox).Text + e.Text) Then
            e.Handled = True
        End If

    End Sub

    Private Sub XAxisSlider_MouseLeftButtonUp(sender As Object, e As System.EventArgs)
        ' Commits on release only when live preview is off, because with it on the drag is handled
        ' through Slider_ValueChanged.
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.ZAngleModel = Me.XAxisSlider.Value
            Model.LivePreview = False
        End If
    End Sub

    Private Sub YAxisSlider_MouseLeftButtonUp(sender As Object, e As System.EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.XAngleModel = Me.YAxisSlider.Value
            Model.LivePreview = False
        End If

    End Sub

    Private Sub ZAxisSlider_MouseLeftButtonUp(sender As Object, e As System.EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            Model.YAngleModel = Me.ZAxisSlider.Value
            Model.LivePreview = False
        End If

    End Sub

    Public ReadOnly Property Model() As Model3dViewModel
        Get
            Return TryCast(DataContext, Model3dViewModel)
        End Get
    End Property

    Private Sub ValueText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            ' Focus cycles from X to Y to Z and back to X. Any box not named XText or YText sends
            ' focus to XText.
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
            ' Then all three angles are written from the sliders with the crosswise mapping, and
            ' LivePreview returns to its saved value.
            Dim live As Boolean = Model.LivePreview
            Model.LivePreview = True
            Model.ZAngleModel = Me.XAxisSlider.Value
            Model.XAngleModel = Me.YAxisSlider.Value
            Model.YAngleModel = Me.ZAxisSlider.Value
            Model.LivePreview = live
        End If

    End Sub

    ''' <summary>
    ''' The sliders are also seeded here, using the crosswise
    ''' mapping.
    ''' </summary>
    Private Sub DataContex_Changed(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        Me.XAxisSlider.Value = Model.ZAngleModel
        Me.YAxisSlider.Value = Model.XAngleModel
        Me.ZAxisSlider.Value = Model.YAngleModel

    End Sub

    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        ' Also raised when DataContex_Changed seeds the sliders, not only during drags.
        UpdateWhileDragged(sender, Model)
    End Sub

End Class
End Namespace
