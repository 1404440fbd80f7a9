' Asks for the number of star sides, starting at 5, and closes with a true result only when a
' nonzero count is chosen.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls.AdditionalShapes.Dialogs
''' <summary>
''' Interaction logic for ChooseStarSetings.xaml
''' </summary>
Partial Public Class ChooseStarSetings
    Inherits Window
    'Just inititalize values
    Public Sub New()
        InitializeComponent()
        dudOutStarSides.Value = 5
    End Sub
    'Insert number of sides
    Public ReadOnly Property SelectedNumber() As Integer
        Get
            Return CInt(dudOutStarSides.Value)
        End Get
    End Property
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.DialogResult = False
        Me.Close()
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Zero keeps the dialog open with a message; any other value, e.g. 5, is accepted and can
        ' be read through SelectedNumber.
        If dudOutStarSides.Value <> 0 Then
            Me.DialogResult = True
            Me.Close()
        Else
            MessageBox.Show("Choose Star sides number", "Model", System.Windows.MessageBoxButton.OK)
        End If
    End Sub
End Class
End Namespace
