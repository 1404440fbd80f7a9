' A user control that exposes the dcPaintingField canvas inside its EditorField child through
' IEditorLayer. Core code can then reach the drawing surface without knowing this control's XAML
' layout.
Imports System.Windows
Imports DrawToolsLib

Namespace Controls.Layers
	Partial Public Class EditorLayer
        Inherits UserControl
        Implements SELBETIX.Core.Windows.IEditorLayer
        Public Sub New()
            MyBase.New()
            Me.InitializeComponent()

            ' Insert code required on object creation below this point.
        End Sub

        Public ReadOnly Property DrawCanvas() As DrawingCanvas Implements SELBETIX.Core.Windows.IEditorLayer.DrawCanvas
            Get
                Return EditorField.dcPaintingField
            End Get
        End Property

    End Class
End Namespace
