' Wraps one value of type T as a WPF dependency property that is registered on the owner's runtime
' type and stored on the owner object itself.
Imports System.Windows

Public Class DependencyPropertyObject(Of T)

    Private f_ownerObject As DependencyObject

    Public ReadOnly DependencyValueProperty As DependencyProperty

    Public Sub New(ByRef ownerObject As Object)
        Dim m_firstValueMetaData As New PropertyMetadata(DirectCast(Nothing, System.Windows.PropertyChangedCallback))
        f_ownerObject = DirectCast(ownerObject, DependencyObject)
        ' WPF keys registration by name and owner type, so a second instance for the same owner
        ' type repeats the name DependencyValue and is rejected; the cast above fails first if the
        ' owner is not a DependencyObject.
        Me.DependencyValueProperty = DependencyProperty.Register("DependencyValue", GetType(T), ownerObject.GetType(), m_firstValueMetaData)
    End Sub

    Public Property DependencyValue() As T
        Get
            Return CType(f_ownerObject.GetValue(Me.DependencyValueProperty), T)
        End Get
        Set(ByVal value As T)
            f_ownerObject.SetValue(Me.DependencyValueProperty, value)
        End Set
    End Property
End Class
