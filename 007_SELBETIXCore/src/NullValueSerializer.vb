Imports System.Windows.Markup

''' <summary>
''' Serializes a property as no value at all, so XAML serialization of a control does not follow
''' the self-references marked with it.
''' </summary>
Public Class NullValueSerializer
    Inherits ValueSerializer

    Public Overrides Function CanConvertToString(ByVal value As Object, ByVal context As IValueSerializerContext) As Boolean
        Return True
    End Function

    Public Overrides Function ConvertToString(ByVal value As Object, ByVal context As IValueSerializerContext) As String
        Return Nothing
    End Function

End Class
