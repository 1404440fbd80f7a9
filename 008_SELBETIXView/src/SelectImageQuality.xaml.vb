Partial Public Class SelectImageQuality
    ''' <summary>
    ''' Starts at the value the dialog shows. Only OK takes the value picked.
    ''' </summary>
    Public Quality As Integer
    Public Sub New()
        Me.InitializeComponent()
        Me.Quality = CInt(dudQuality.Value)
        Me.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
        Me.WindowStyle = System.Windows.WindowStyle.ToolWindow
        Me.Title = "Select image quality"
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private Sub ButtonOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Quality = CInt(dudQuality.Value)
        Me.Close()
    End Sub

End Class
