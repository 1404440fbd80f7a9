Imports System.Windows.Media.Media3D

Namespace Controls.Models3D

Public Class ShadowEffect
    Inherits ModelVisual3D

#Region "Constructor"

    ''' <summary>
    ''' Without InitializeComponent the visual has no shadow mesh or material.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A ModelVisual3D has no DataContext, so the model view hands its view model over and the
    ''' shadow's strength follows its ShadowOpasity.
    ''' </summary>
    Public Sub New(model As Object)
        Me.New()
        Dim strength As New System.Windows.Data.Binding("ShadowOpasity") With {.Source = model}
        System.Windows.Data.BindingOperations.SetBinding(shadowDiffuseBrush.Brush, Brush.OpacityProperty, strength)
    End Sub

#End Region

End Class

End Namespace
