''' <summary>
''' Code-behind for the loading window, whose Loaded handler does nothing.
''' </summary>
Public Class LoadingWindow

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

    End Sub
End Class
