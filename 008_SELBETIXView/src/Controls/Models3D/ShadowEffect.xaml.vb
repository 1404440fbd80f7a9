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

#End Region

End Class

End Namespace
