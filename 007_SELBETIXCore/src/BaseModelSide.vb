Imports System.ComponentModel

''' <summary>
''' Базовый класс стороны модели с уведомлением об изменении свойств
''' </summary>
''' <remarks></remarks>
Public Class BaseModelSide : Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub NotifyPropertyChanged(ByVal propertyName As String)
        ' With no subscribers, RaiseEvent does nothing, so this can be called before any binding
        ' exists.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
