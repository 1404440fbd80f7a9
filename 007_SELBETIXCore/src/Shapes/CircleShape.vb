' Ellipse shape whose WPF Ellipse uses Uniform stretch, so it renders as a circle.
Imports System.Windows.Shapes

Namespace Shapes
Public Class CircleShape
    Inherits EllipseShape

    Public Sub New()
        EllipseObject = New Ellipse()
        EllipseObject.Stretch = System.Windows.Media.Stretch.Uniform
    End Sub

End Class
End Namespace
