Imports System.Windows.Controls
Namespace Controls.UIControls
''' <summary>
''' Interaction logic for Axes.xaml
''' </summary>
Partial Public Class Axes
    ''' <summary>
    ''' Placeholder view. The constructor only loads its empty grid.
    ''' </summary>
    Public Sub New()

        ' InitializeComponent() aufrufen. It is required for designer support.
        Me.InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

    End Sub
End Class
End Namespace
