' Code-behind for the collapsible general-settings panel. It shows the combine check box only when
' the current user's DeLuxeVersion flag is set, and opens a modal background picker seeded with
' the model's background colour.
Imports System.Windows
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.View.Controls.EditorWindows

Namespace Controls.Settings
    Partial Public Class GeneralSettings
        Inherits VisibleControl

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            CombineCheckBox.Visibility = If(Core.GlobalDrawingState.CurrentUser.DeLuxeVersion, Visibility.Visible, Visibility.Collapsed)
            ' Add any initialization after the InitializeComponent() call.

        End Sub

        Private Sub TextBlock_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
            If Show = Windows.Visibility.Visible Then
                Show = Windows.Visibility.Collapsed
            Else
                Show = Windows.Visibility.Visible
            End If

            ContentPanel.Visibility = Show
        End Sub

        Private Sub btnChangeBackground_Click(sender As Object, e As RoutedEventArgs)
            ' The picker shares this panel's DataContext and blocks until it is closed. The
            ' DataContext must be a Model3dViewModel, or reading the colour throws.
            Dim presetWindows = New SelectBackgroundWindow(TryCast(DataContext, Model3dViewModel).BackgroundColor) With {.DataContext = DataContext}
            presetWindows.ShowDialog()
        End Sub
    End Class
End Namespace
