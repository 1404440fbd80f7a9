' Holds a replaceable TextDecorationCollection that starts as a new empty collection for each
' instance, so reads return a collection until a caller assigns Nothing.
Namespace Text
Public Class FontDecorations
    Public Sub New()

    End Sub

    Public Property TextDecorationCollection() As System.Windows.TextDecorationCollection
        Get
            Return p_textdecors
        End Get
        Set(ByVal value As System.Windows.TextDecorationCollection)
            p_textdecors = value
        End Set
    End Property

    Private p_textdecors As System.Windows.TextDecorationCollection = New System.Windows.TextDecorationCollection()

End Class
End Namespace
