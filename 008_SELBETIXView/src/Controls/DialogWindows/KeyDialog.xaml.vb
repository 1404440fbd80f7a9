Namespace Controls.DialogWindows
''' <summary>
''' Interaction logic for KeyDialog.xaml: takes a license key and validates it.
''' </summary>
Partial Public Class KeyDialog
    Inherits Window

    ''' <summary>
    ''' A key the validator accepts is stored by it and closes the dialog; otherwise the dialog
    ''' stays open and shows why the key was refused.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Dim license As New SELBETIX.Core.QLM.LicenseValidator()
        Dim needsActivation As Boolean = False
        Dim errorMsg As String = String.Empty
        If license.ValidateLicense(txtKey.Text, String.Empty, String.Empty, needsActivation, errorMsg) Then
            Me.DialogResult = True
        Else
            MessageBox.Show("The key was not accepted. " & errorMsg, Me.Title)
        End If
    End Sub
End Class
End Namespace
