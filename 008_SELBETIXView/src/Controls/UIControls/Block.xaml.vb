Imports System.Windows.Controls
Namespace Controls.UIControls
''' <summary>
''' Interaction logic for Block.xaml
''' </summary>
Partial Public Class Block
    ''' <summary>
    ''' Placeholder view holding an empty Block group box; no logic.
    ''' </summary>
    Public Sub New()

        ' InitializeComponent() aufrufen. It is required for designer support.
        Me.InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

    End Sub
End Class
End Namespace
