' A color-picker dialog for the background color. It opens with a given color and shows each newly
' picked color in a preview rectangle. On OK it writes the chosen color to BackgroundColor on the
' Model3dViewModel set as its DataContext, then closes.
Imports System.Windows

Namespace Controls.EditorWindows
	Partial Public Class SelectBackgroundWindow
        Public IsTransparent = True
        Public Sub New(ByVal c As System.Windows.Media.Color)
            MyBase.New()
            Me.InitializeComponent()

            ' Insert code required on object creation below this point.
            Me.WindowStartupLocation = Windows.WindowStartupLocation.CenterScreen
            Me.WindowStyle = WindowStyle.ToolWindow
            ' The picker and the rectangle both start with the same color, so the preview matches
            ' before any change event fires.
            colorPick.SelectedColor = c
            rect.Fill = New Media.SolidColorBrush(c)
        End Sub
        Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Only this handler changes the view model, so Cancel or any other close leaves the
            ' background as it was.
            TryCast(Me.DataContext, SELBETIX.Core.ViewModels.Model3dViewModel).BackgroundColor = colorPick.SelectedColor
            Me.Close()
        End Sub
        Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            Me.Close()
        End Sub
        Private Sub ColorPicker_SelectedColorChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Windows.Media.Color))
            rect.Fill = New Media.SolidColorBrush(e.NewValue)
        End Sub
    End Class
End Namespace
