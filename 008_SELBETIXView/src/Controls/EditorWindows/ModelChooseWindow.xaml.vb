' Code-behind for a modal dialog where the user picks a Model from the rcbModel combo box, and a
' caller reads SelectedModel after a True dialog result. The window binds to its own
' MouseOverViewModel, fed the Tag of the TextBlock under the mouse.
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls.EditorWindows
''' <summary>
''' Interaction logic for ModelChooseWindow.xaml
''' </summary>
Partial Public Class ModelChooseWindow


    Private f_viewModel As MouseOverViewModel = New MouseOverViewModel()

    Public Sub New()
        InitializeComponent()
        DataContext = Me.ViewModel
    End Sub

    Public ReadOnly Property SelectedModel As Model
        Get
            Return CType(rcbModel.SelectedItem, Model)
        End Get

    End Property



    Public ReadOnly Property ViewModel As MouseOverViewModel
        Get
            Return f_viewModel
        End Get
    End Property


    Private Sub CancelButton_Click(sender As Object, e As RoutedEventArgs)
        DialogResult = False
        Close()
    End Sub

    Private Sub OkButton_Click(sender As Object, e As RoutedEventArgs)
        ' OK closes only when an item is selected, so a True result always comes with a selection.
        If rcbModel.SelectedIndex <> -1 Then

            DialogResult = True
            Close()

        Else
            MessageBox.Show("Choose Fase Model", "Model", MessageBoxButton.OK)
        End If
    End Sub

    Private Sub rcbModel_DropDownOpened(sender As Object, e As EventArgs)
        selectText.SetValue(Panel.ZIndexProperty, 0)
    End Sub

    Private Sub rcbModel_DropDownClosed(sender As Object, e As EventArgs)
        ' selectText is set to ZIndex 0 while the list is open and goes back to 1 only if it
        ' closes with nothing chosen.
        If rcbModel.SelectedIndex <> -1 Then

            selectText.SetValue(Panel.ZIndexProperty, 0)
        Else
            selectText.SetValue(Panel.ZIndexProperty, 1)
        End If

    End Sub

    Private Sub TextBlock_MouseMove(sender As Object, e As Input.MouseEventArgs)
        Me.ViewModel.MouseOverModel = CStr(TryCast(sender, TextBlock).Tag)
    End Sub
End Class
End Namespace
