' Edits the values of a model's actions from a collapsible panel. Key presses in value boxes are
' filtered by a number pattern. Slider release or Enter writes ActionValue on the row's
' ModelAction, and each of these writes briefly sets Model.LivePreview to True and then restores
' it.
Imports System.Text.RegularExpressions
Imports System.ComponentModel
Imports SELBETIX.Core.ViewModels

Namespace Controls.Settings
Partial Public Class ModelActionSettings
    Inherits VisibleControl

    Public Event MoveWatermarket As EventHandler

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property Model() As Model3dViewModel
        Get
            ' Nothing whenever DataContext is not a Model3dViewModel.
            Return TryCast(DataContext, Model3dViewModel)
        End Get
    End Property

    Private Sub TextBlock_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ' Flips Show between Visible and Collapsed and copies it to ContentPanel, so a second
        ' click restores the first state.
        If Me.Show = Windows.Visibility.Visible Then
            Me.Show = Windows.Visibility.Collapsed
        Else
            Me.Show = Windows.Visibility.Visible
        End If
        Me.ContentPanel.Visibility = Me.Show


    End Sub

    Private Sub ValueText_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        Dim re As New Regex("^(\d|-)?(\d|,)*\.?\d*$")
        ' The candidate is the current text with the new input appended. "-1,2" plus "." matches,
        ' while "1.2" plus "." fails because only one dot is allowed. Rejected input is marked
        ' handled and never reaches the box.
        If Not re.IsMatch(CType(sender, System.Windows.Controls.TextBox).Text + e.Text) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' With LivePreview off, the slider's binding writes nothing, so ActionValue is written here or on
    ''' Enter. Each row's DataContext is its ModelAction item. The write is skipped while LivePreview is already
    ''' raised.
    ''' </summary>
    Private Sub ListSlider_MouseUp(sender As Object, e As EventArgs)
        If Not Model.LivePreview Then
            Model.LivePreview = True
            CType(CType(sender, System.Windows.Controls.Slider).DataContext, ModelAction).ActionValue = CType(sender, System.Windows.Controls.Slider).Value
            Model.LivePreview = False
        End If
    End Sub

    Private Sub ValueText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs)
        If e.Key = System.Windows.Input.Key.Enter Then
            Dim value As Double
            ' Unparseable text leaves ActionValue unchanged, and parsing follows the current
            ' culture.
            If Double.TryParse(CType(sender, System.Windows.Controls.TextBox).Text, value) Then
                Dim live As Boolean = Model.LivePreview
                Model.LivePreview = True
                CType(CType(sender, System.Windows.Controls.TextBox).DataContext, ModelAction).ActionValue = value
                Model.LivePreview = live
            End If
        End If
    End Sub

    Private Sub Slider_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))
        UpdateWhileDragged(sender, Model)
    End Sub

End Class
End Namespace
