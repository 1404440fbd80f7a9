' Carries one property change as event data: which property changed, the value before the change
' and the value after it. Both values are held as Object, so listeners cast them to the property's
' type themselves.
Imports System.Reflection

''' <summary>
''' Класс параметров события изменения состояния объекта
''' </summary>
''' <remarks></remarks>
Public Class DrawingStateChangedEventArgs : Inherits EventArgs

    'Изменённое свойство
    Private f_ChangedProperty As PropertyInfo = Nothing
    Private f_ChangedPropertyName As String = String.Empty
    'Старое значение
    Private f_OldValue As Object = Nothing
    'Новое значение
    Private f_NewValue As Object = Nothing

    ''' <summary>
    ''' Identifies the property by reflection data; ChangedPropertyName then keeps its empty-string
    ''' default.
    ''' </summary>
    Public Sub New(ByVal changedProperty As PropertyInfo, _
                   ByVal oldValue As Object, ByVal newValue As Object)
        f_ChangedProperty = changedProperty
        f_OldValue = oldValue
        f_NewValue = newValue
    End Sub

    ''' <summary>
    ''' Identifies the property by name only; ChangedProperty then stays Nothing, so listeners must
    ''' check which of the two is set.
    ''' </summary>
    Public Sub New(ByVal changedPropertyName As String, _
                   ByVal oldValue As Object, ByVal newValue As Object)
        f_ChangedPropertyName = changedPropertyName
        f_OldValue = oldValue
        f_NewValue = newValue
    End Sub

    Public ReadOnly Property ChangedProperty() As PropertyInfo
        Get
            Return f_ChangedProperty
        End Get
    End Property

    Public ReadOnly Property ChangedPropertyName() As String
        Get
            Return f_ChangedPropertyName
        End Get
    End Property

    Public ReadOnly Property OldValue() As Object
        Get
            Return f_OldValue
        End Get
    End Property

    Public ReadOnly Property NewValue() As Object
        Get
            Return f_NewValue
        End Get
    End Property

End Class
