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
Public Class FieldResizingAdorner
    Inherits ResizingAdonerBase
    Public Sub New(ByVal adornedElement As UIElement)
        MyBase.New(adornedElement)
        ' Cleared before any handle is built, so EnforceSize only fills NaN sizes and never caps
        ' this element to its parent's size.
        f_IsSetMaxResizeBounds = False
        ' Only these three handles exist, so AddAdornerHandles wires just the bottom-right,
        ' bottom-center and center-right handlers; it must run after they are built.
        BuildAdornerCorner(bottomRight, Cursors.SizeNWSE)
        BuildAdornerCorner(bottomCenter, Cursors.SizeNS)
        BuildAdornerCorner(centerRight, Cursors.SizeWE)
        AddAdornerHandles()
        AddAdditionAdornerHandles()
    End Sub
    Protected Sub AddAdditionAdornerHandles()

        If (bottomCenter IsNot Nothing) Then

        End If

        If (centerRight IsNot Nothing) Then

        End If
    End Sub
    Private Sub HandleThumbVisibility(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            EnforceSize(element)

            Dim origWidth As Double
            Dim newWidth As Double
            Dim origLeft As Double
            ' Ensure that the Width and Height are properly initialized after
            ' the resize.
            element.Height = Math.Max(args.VerticalChange + element.Height, hitThumb.DesiredSize.Height)

            ' Change the size by the amount the user drags the mouse, as long
            ' as it's larger than the width or height of an adorner.
            origWidth = element.Width

            newWidth = Math.Max(element.Width - args.HorizontalChange, hitThumb.DesiredSize.Width)
            origLeft = Canvas.GetLeft(element)
            element.Width = newWidth
            Canvas.SetLeft(element, origLeft - (newWidth - origWidth))

        End If
    End Sub
    ''' <summary>
    ''' New handles get this opacity, and AddThumbOpacityLayer restores it when a handle lies inside
    ''' the visual element's bounds.
    ''' </summary>
    Protected Overrides ReadOnly Property OpacityCornerValue() As Double
        Get
            Return 0.8
        End Get
    End Property

    ''' <summary>
    ''' Build adorner's specific corner.
    ''' </summary>
    ''' <param name="cornerThumb">The corner thumb.</param>
    ''' <param name="customizedCursor">The customizedCursor.</param>
    Private Sub BuildAdornerCorner(ByRef cornerThumb As Thumb, ByVal customizedCursor As Cursor)

        ' ByRef fills the protected field directly; an existing handle is kept, so it is never
        ' added to visualChildren twice.
        If cornerThumb IsNot Nothing Then Return

        ' Set some arbitrary visual characteristics.
        cornerThumb = New Thumb() With {.Cursor = customizedCursor, .Height = 8, .Width = 8, .Opacity = OpacityCornerValue, .Background = New SolidColorBrush(Colors.MediumBlue)}

        visualChildren.Add(cornerThumb)

    End Sub

End Class
End Namespace
