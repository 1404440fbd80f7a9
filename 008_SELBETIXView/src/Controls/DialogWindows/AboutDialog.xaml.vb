' Shows license status in the about window. The constructor validates the license, then sets the
' edition label, its color and which license buttons are visible. The other handlers open web
' pages, switch to the key dialog or clear the stored keys.
Imports System.Windows
Imports System.Windows.Media

Namespace Controls.DialogWindows
''' <summary>
''' Interaction logic for AboutDialog.xaml
''' </summary>
Partial Public Class AboutDialog
    Inherits Window

    Protected license As SELBETIX.Core.QLM.LicenseValidator
    Private computerID As String

    Public Sub New(ByVal isR As Boolean, ByVal isPro As Boolean)
        InitializeComponent()
        Dim returnMsg As String
        Dim needsActivation As Boolean = False
        returnMsg = String.Empty
        computerID = String.Empty
        license = New SELBETIX.Core.QLM.LicenseValidator()
        ' When validation fails, the label and buttons keep their XAML defaults.
        If license.ValidateLicenseAtStartup(computerID, needsActivation, returnMsg) Then
            ' The feature checks choose the label. Feature 0 without feature 1 gives green
            ' Standard, both give green Professional, and feature 1 without feature 0 gives the
            ' red trial label and shows the clear button. With neither feature the text is left
            ' unchanged.
            If license.QlmLicense.IsFeatureEnabledEx(0, 1) And Not license.QlmLicense.IsFeatureEnabledEx(1, 1) Then
                txtType.Text = "Registered Standard Edition"
                txtType.Foreground = New SolidColorBrush(Colors.Green)
            End If
            If license.QlmLicense.IsFeatureEnabledEx(1, 1) And license.QlmLicense.IsFeatureEnabledEx(0, 1) Then
                txtType.Text = "Registered Professional Edition"
                txtType.Foreground = New SolidColorBrush(Colors.Green)
            ElseIf license.QlmLicense.IsFeatureEnabledEx(1, 1) And Not license.QlmLicense.IsFeatureEnabledEx(0, 1) Then
                txtType.Text = "Professional Edition Trial Version"
                txtType.Foreground = New SolidColorBrush(Colors.Red)
                btnClearLicense.Visibility = Visibility.Visible
            End If
            ' Any successful validation hides the license entry button, whichever edition matched.
            btnLicense.Visibility = Visibility.Collapsed
        End If
    End Sub

    Private Sub borHome_MouseLeftButtonDown(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Process.Start hands the address to the shell, which opens it with the default handler.
        Process.Start("www.app-vendor.example/")
    End Sub

    Private Sub borTemplate_MouseLeftButtonDown(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Process.Start("www.app-vendor.example/templates/")
    End Sub

    Private Sub borSupport_MouseLeftButtonDown(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Process.Start("www.app-vendor.example/support/")
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.Close()
    End Sub

    Private Sub btnLicense_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim keyDlg As New KeyDialog()
        ' The about window closes first, and the key dialog is owned by the main window instead of
        ' this one.
        Me.Close()
        keyDlg.Owner = System.Windows.Application.Current.MainWindow
        keyDlg.ShowDialog()
    End Sub

    Private Sub btnClearLicense_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        license.DeleteKeys()
        MessageBox.Show("The Professional Edition Trial license has been cleared. Restart Virtual Cover Creator and then enter your permanent license key.", "Clear")
        ' Hidden rather than Collapsed keeps the button's layout space.
        btnClearLicense.Visibility = Visibility.Hidden
    End Sub
End Class
End Namespace
