' Shape settings panel whose isFill constructor collapses the movement, border and thickness
' sections, while the parameterless constructor leaves every section as the XAML defines it.
Imports System.Windows.Controls

Imports SELBETIX.View.Controls

Namespace Controls.PanelUserControls
Partial Public Class ShapePanel
    Inherits UserControl

    ''' <summary>
    ''' This parameterless constructor is required for the designer.
    ''' </summary>
    Public Sub New()

        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' Passing False gives the same result as the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal isFill As Boolean)
        Me.InitializeComponent()

        If isFill Then
            sckMovement.Visibility = Windows.Visibility.Collapsed

            sckBorder.Visibility = Windows.Visibility.Collapsed
            sckThickness.Visibility = Windows.Visibility.Collapsed
        End If


    End Sub

End Class
End Namespace
