' Base class for the settings panels. Show starts Visible and raises no notification, so derived
' panels copy it onto their content themselves.
Imports System.Windows
Imports System.Windows.Controls
Namespace Controls.Settings
Public Class VisibleControl
    Inherits UserControl
    Sub New()
        Me.Show = System.Windows.Visibility.Visible
    End Sub
    Private showProperty As Visibility
    Property Show As Visibility
        Get
            Return Me.showProperty
        End Get
        Set(ByVal value As Visibility)
            Me.showProperty = value
        End Set
    End Property

End Class
End Namespace
