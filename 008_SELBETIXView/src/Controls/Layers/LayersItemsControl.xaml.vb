Imports System.Windows

Namespace Controls.Layers
    Partial Public Class LayersItemsControl

        ''' <summary>
        ''' Only loads the XAML layout. Nothing here attaches handlers to its controls.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.InitializeComponent()

            ' Insert code required on object creation below this point.
        End Sub
    End Class
End Namespace
