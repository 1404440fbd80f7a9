' Minimal INotifyPropertyChanged base: view models call NotifyPropertyChanged with a property
' name, which raises PropertyChanged with this object as the sender.
Imports System.ComponentModel

Namespace ViewModels
Public Class BaseViewModel
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub NotifyPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub
End Class
End Namespace
