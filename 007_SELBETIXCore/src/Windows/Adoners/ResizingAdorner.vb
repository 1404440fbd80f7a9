#Region " Imports "

Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects

#End Region 'Imports

Namespace Windows.Adoners
''' <summary>
''' Adorner for resizing elements on a canvas.
''' </summary>
Public Class ResizingAdorner
    Inherits ResizingAdonerBase
    ''' <summary>
    ''' Builds the four 14 x 14 corner handles, then wires their drag handlers. The edge handles
    ''' stay Nothing.
    ''' </summary>
    Public Sub New(ByVal adornedElement As UIElement)
        MyBase.New(adornedElement)
        BuildAdornerCorner(topLeft, Cursors.SizeNWSE)
        BuildAdornerCorner(topRight, Cursors.SizeNESW)
        BuildAdornerCorner(bottomLeft, Cursors.SizeNESW)
        BuildAdornerCorner(bottomRight, Cursors.SizeNWSE)
        AddAdornerHandles()
    End Sub
    ''' <summary>
    ''' Set to 0 for when drag and drop within Parent surface container.
    ''' </summary>
    Protected Overrides ReadOnly Property OpacityCornerValue() As Double
        Get
            Return 0.0F
        End Get
    End Property

    ''' <summary>
    ''' Build adorner's specific corner.
    ''' </summary>
    ''' <param name="cornerThumb">The corner thumb.</param>
    ''' <param name="customizedCursor">The customizedCursor.</param>
    Private Sub BuildAdornerCorner(ByRef cornerThumb As Thumb, ByVal customizedCursor As Cursor)

        ' ByRef fills the protected field; an existing thumb is kept and never added twice.
        If cornerThumb IsNot Nothing Then Return

        ' Set some arbitrary visual characteristics.
        cornerThumb = New Thumb() With {.Cursor = customizedCursor, .Height = 14, .Width = 14, .Opacity = OpacityCornerValue, .Background = New SolidColorBrush(Colors.MediumBlue)}

        visualChildren.Add(cornerThumb)
    End Sub

End Class 'ResizingAdorner
End Namespace
