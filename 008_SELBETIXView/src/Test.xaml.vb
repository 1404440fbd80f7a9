''' <summary>
''' Interaction logic for Test.xaml
''' </summary>
Public Partial Class Test


    ''' <summary>
    ''' Loads the XAML, which shows a colour picker already open; there is no further logic.
    ''' </summary>
    Public Sub New()

        ' InitializeComponent() aufrufen. It is required for designer support.
        Me.InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen

    End Sub

End Class
