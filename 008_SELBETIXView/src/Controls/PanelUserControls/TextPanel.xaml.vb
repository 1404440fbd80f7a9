Imports System.Windows.Controls
Imports VELDATIX.Ribbon
Imports System.Drawing.Text
Imports SELBETIX.View.Controls.UIControls


Namespace Controls.PanelUserControls
''' <summary>
''' Interaction logic for TextPanel.xaml
''' </summary>
Partial Public Class TextPanel
	Inherits UserControl

    ''' <summary>
    ''' This parameterless constructor is required for the designer.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()
        ' Fills the family list with every installed system font, stored by name as plain strings
        ' rather than font objects.
        Using installedFonts As New InstalledFontCollection()

            For Each [Family] As System.Drawing.FontFamily In installedFonts.Families
                Me.Families.Items.Add([Family].Name)
            Next
        End Using

    End Sub


End Class
End Namespace
