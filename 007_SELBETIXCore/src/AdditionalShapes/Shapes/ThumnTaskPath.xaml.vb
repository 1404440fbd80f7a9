' Builds the thumb-task vector path, filled with the given color.
Imports System.Windows.Media

Namespace AdditionalShapes.Shapes
Public Partial Class ThumnTaskPath
    Public Sub New(ByVal colorBorder As Color)
        ' Initialize XAML
        InitializeComponent()
        Me.pathData.Fill = New SolidColorBrush(colorBorder)

    End Sub

End Class
End Namespace
