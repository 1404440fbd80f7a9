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
''' Hosts up to six Thumb handles for one adorned element. A subclass fills the thumb fields it
''' wants, adds each one to visualChildren, then calls AddAdornerHandles; a thumb left as Nothing is
''' skipped everywhere.
''' </summary>
Public Class ResizingAdonerBase
    Inherits Adorner
#Region " Private Fields "
    ''' <summary>
    ''' When Nothing, EnforceSize uses the adorned element's Parent, and only if that parent is a
    ''' FrameworkElement.
    ''' </summary>
    Protected f_parentElement As FrameworkElement = Nothing
    ''' <summary>
    ''' While Nothing, AddThumbVisualLayer and AddThumbOpacityLayer leave every thumb unchanged.
    ''' </summary>
    Protected f_visualElement As FrameworkElement = Nothing
    Protected f_ResizingElementControl As FrameworkElement = Nothing
    ''' <summary>
    ''' True by default, so EnforceSize caps MaxWidth and MaxHeight to the parent's actual size on
    ''' every drag step.
    ''' </summary>
    Protected f_IsSetMaxResizeBounds As Boolean = True
#End Region 'Private Fields

#Region " Public Properties "

    ''' <summary>
    ''' Handy hook for setting the parent for the resizing adorners to be the same as the visual parent  
    ''' of the element to be resized for better docking behaviors.  If this is null we use 
    ''' the adorned element's parent on the fly.
    ''' </summary>
    ''' <value>The parent element control.</value>
    Public Property ParentElementControl() As FrameworkElement
        Get
            Return f_parentElement
        End Get
        Set(ByVal value As FrameworkElement)
            f_parentElement = value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the visual element used while manipulating adorner layers.
    ''' </summary>
    ''' <value>The visual element.</value>
    Public Property VisualElement() As FrameworkElement
        Get
            Return f_visualElement
        End Get
        Set(ByVal value As FrameworkElement)
            f_visualElement = value
        End Set
    End Property

    ''' <summary>
    ''' In case this resizer has many controls in it and resizing this 
    ''' is handled by reposition offsets in paging (e.g. Slider control), then 
    ''' this handle allow resizing logic to calculate differently for Max 
    ''' resize bounds.  Set to Nothing to disable, else it has be to set to the 
    ''' repositioning Canvas for the Resizing logic in order for it to re-calculate 
    ''' correctly.
    ''' </summary>
    Public Property ResizingElementControl() As FrameworkElement
        Get
            Return f_ResizingElementControl
        End Get
        Set(ByVal value As FrameworkElement)
            f_ResizingElementControl = value
        End Set
    End Property

    ''' <summary>
    ''' Limit the resizing based on the Max ActualWidth and  
    ''' ActualHeight of the Parent master view.
    ''' </summary>
    Public Property IsSetMaxResizeBounds() As Boolean
        Get
            Return f_IsSetMaxResizeBounds
        End Get
        Set(ByVal value As Boolean)
            f_IsSetMaxResizeBounds = value
        End Set
    End Property

#End Region 'Public Properties

#Region " Fields "
    '''<summary> Common corners from shared class hierarchy. </summary>
    Protected bottomLeft As Thumb, bottomRight As Thumb, topLeft As Thumb, topRight As Thumb, centerRight As Thumb, bottomCenter As Thumb
    ''' <summary>
    ''' VisualChildrenCount and GetVisualChild expose only this collection, so a thumb not added
    ''' here is neither drawn nor hit-tested.
    ''' </summary>
    Protected visualChildren As VisualCollection

#End Region 'Fields

#Region " Constructors "
    ''' <summary>
    ''' Initializes a new ResizingAdornerBase instance.
    ''' </summary>
    ''' <param name="adornedElement">The adorned element.</param>
    Public Sub New(ByVal adornedElement As UIElement)
        ' The base constructor runs first, so visualChildren exists before a subclass constructor
        ' builds its thumbs.
        MyBase.New(adornedElement)
        ' Add some child visuals.
        visualChildren = New VisualCollection(Me)

    End Sub

#End Region 'Constructors

    ''' <summary>
    ''' Add handlers for each specific adorner's corners.
    ''' </summary>
    Protected Sub AddAdornerHandles()
        ' Call this once, after the thumbs are built. A second call would attach each handler
        ' again and apply every drag delta twice.
        If bottomLeft IsNot Nothing Then
            AddHandler bottomLeft.DragDelta, AddressOf HandleBottomLeft
            AddHandler bottomLeft.DragCompleted, AddressOf DropThumbCorner
        End If

        If bottomRight IsNot Nothing Then
            AddHandler bottomRight.DragDelta, AddressOf HandleBottomRight
            AddHandler bottomRight.DragCompleted, AddressOf DropThumbCorner
        End If

        If topLeft IsNot Nothing Then
            AddHandler topLeft.DragDelta, AddressOf HandleTopLeft
            AddHandler topLeft.DragCompleted, AddressOf DropThumbCorner
        End If

        If topRight IsNot Nothing Then
            AddHandler topRight.DragDelta, AddressOf HandleTopRight
            AddHandler topRight.DragCompleted, AddressOf DropThumbCorner
        End If

        If bottomCenter IsNot Nothing Then
            AddHandler bottomCenter.DragDelta, AddressOf HandleBottomCenter
            AddHandler bottomCenter.DragCompleted, AddressOf DropThumbCorner
        End If

        If centerRight IsNot Nothing Then
            AddHandler centerRight.DragDelta, AddressOf HandleCenterRight
            AddHandler centerRight.DragCompleted, AddressOf DropThumbCorner
        End If
    End Sub 'AddAdornerHandles

    ''' <summary>
    ''' After any drop or mouse up then reset corners visibility.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragCompletedEventArgs instance containing the event data.</param>
    Private Sub DropThumbCorner(ByVal sender As Object, ByVal args As DragCompletedEventArgs)
        ' Runs after every handle drag ends and re-checks all handles, not only the one that was
        ' dragged.
        SetCornersVisibility()
    End Sub


    ''' <summary>
    ''' Scan and reset all corners visibility.
    ''' </summary>
    Public Sub SetCornersVisibility()
        AddThumbVisualLayer(bottomLeft)
        AddThumbVisualLayer(bottomRight)
        AddThumbVisualLayer(topLeft)
        AddThumbVisualLayer(topRight)
        AddThumbVisualLayer(centerRight)
        AddThumbVisualLayer(bottomCenter)

    End Sub

    ''' <summary>
    ''' Set visibility on the adoner thumb based on whether it's within parent layer bounds.
    ''' </summary>
    ''' <param name="hitThumb">The ref hitThumb.</param>
    Public Sub AddThumbVisualLayer(ByRef hitThumb As Thumb)

        ' Check if we have a parent and managed to find a thumb.
        If (f_visualElement IsNot Nothing) And (hitThumb IsNot Nothing) Then

            ' The bounds start at the visual element's screen origin and use its DesiredSize. The
            ' thumb is tested by its own bottom-right corner in screen coordinates. PointToScreen
            ' throws unless both visuals are shown in a presentation source.
            Dim layerBounds As New Rect(f_visualElement.PointToScreen(New Point(0, 0)), f_visualElement.DesiredSize)

            ' Compare to see if the thumb absolute position is inside the parent layer bounds.
            If Not layerBounds.Contains(hitThumb.PointToScreen(New Point(hitThumb.ActualWidth, hitThumb.ActualHeight))) Then
                ' A hidden thumb no longer receives mouse input.
                hitThumb.Visibility = Visibility.Hidden
            Else
                ' Inside the bounds the thumb is shown again and drawn at the corner opacity.
                hitThumb.Visibility = Visibility.Visible
                hitThumb.Opacity = OpacityCornerValue
            End If
        End If
    End Sub 'AddThumbVisualLayer


    ''' <summary>
    ''' Ensure the adorned element's size is at least the same as the DesiredSize of the adorner.
    ''' </summary>
    ''' <remarks>
    ''' For handling the Design state resizing and TemplateBinding 
    ''' to not throw exception by returning NaN, we add the following IsNaN 
    ''' code.  If adorned UI element is empty or NaN, then use the 
    ''' minimal DesiredSize as default width/height assigned.
    ''' </remarks>
    ''' <param name="adornedElement">The adorned element.</param>
    Protected Sub EnforceSize(ByVal adornedElement As FrameworkElement)
        ' Equals is needed here. NaN = NaN is False, while Double.Equals treats two NaN values as
        ' equal. An auto-sized element reports NaN, and NaN plus a drag change would stay NaN.
        If adornedElement.Width.Equals(Double.NaN) Then
            adornedElement.Width = adornedElement.DesiredSize.Width
        End If
        If adornedElement.Height.Equals(Double.NaN) Then
            adornedElement.Height = adornedElement.DesiredSize.Height
        End If

        ' IIf evaluates both arguments and returns Object, hence the outer TryCast.
        Dim parent As FrameworkElement = TryCast(IIf(f_parentElement Is Nothing, TryCast(adornedElement.Parent, FrameworkElement), f_parentElement), FrameworkElement)
        If parent IsNot Nothing And f_IsSetMaxResizeBounds Then
            ' These caps are reset on each call, so a parent resize takes effect on the next drag
            ' step. Width may still be set above MaxWidth, but layout renders no more than
            ' MaxWidth.
            adornedElement.MaxHeight = parent.ActualHeight
            adornedElement.MaxWidth = parent.ActualWidth

            ' Patch for resizing elements with re-alignment in Canvas 
            ' For e.g. Slider values re-calc
            Dim distanceRightToLeftOffset As Double
            Dim distanceBottomToTopOffset As Double
            ' Extends the caps by the negated Canvas offsets of the repositioning control.
            ' Example: parent 500 wide, control at Left -200, MaxWidth 700. An unset offset reads
            ' NaN and leaves that cap unchanged.
            If f_ResizingElementControl IsNot Nothing Then
                distanceRightToLeftOffset = -Canvas.GetLeft(f_ResizingElementControl)
                distanceBottomToTopOffset = -Canvas.GetTop(f_ResizingElementControl)

                If Not distanceRightToLeftOffset.Equals(Double.NaN) Then
                    adornedElement.MaxWidth += distanceRightToLeftOffset
                End If

                If Not distanceBottomToTopOffset.Equals(Double.NaN) Then
                    adornedElement.MaxHeight += distanceBottomToTopOffset
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' When needed to position the corners within the Arrangement logic.
    ''' </summary>
    ''' <param name="finalSize">The size of the area within the parent in which it should arrange itself and its children.</param>
    ''' <returns>The actual size used. Usually, finalSize is returned unless the UIElement wants to confine itself to a smaller area than was offered. If the UIElement is sized to content, it is also permissible for it to use an area smaller than that which was offered only if it must because of MinWidth, MaxWidth, MinHeight, or MaxHeight values. In these cases, finalSize is returned.</returns>
    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        ' Each handle box takes the adorner's DesiredSize and is centred on a corner of the
        ' adorned element's DesiredSize. Example: element 100 x 60 with a 14 x 14 box puts
        ' top-right at (93, -7) and bottom-right at (93, 53).
        Dim desiredWidth As Double = AdornedElement.DesiredSize.Width
        Dim desiredHeight As Double = AdornedElement.DesiredSize.Height

        Dim adornerWidth As Double = Me.DesiredSize.Width
        Dim adornerHeight As Double = Me.DesiredSize.Height
        ' An unmeasured element reports 0, so the arranged size is used instead and the handles do
        ' not all stack at the origin.
        If desiredWidth = 0 And adornerWidth > 0 Then
            desiredWidth = finalSize.Width
        End If
        If desiredHeight = 0 And adornerHeight > 0 Then
            desiredHeight = finalSize.Height
        End If

        If topLeft IsNot Nothing Then
            topLeft.Arrange(New Rect(-adornerWidth / 2, -adornerHeight / 2, adornerWidth, adornerHeight))
        End If

        If topRight IsNot Nothing Then
            topRight.Arrange(New Rect(desiredWidth - adornerWidth / 2, -adornerHeight / 2, adornerWidth, adornerHeight))
        End If

        If bottomLeft IsNot Nothing Then
            bottomLeft.Arrange(New Rect(-adornerWidth / 2, desiredHeight - adornerHeight / 2, adornerWidth, adornerHeight))
        End If

        If bottomRight IsNot Nothing Then
            bottomRight.Arrange(New Rect(desiredWidth - adornerWidth / 2, desiredHeight - adornerHeight / 2, adornerWidth, adornerHeight))
        End If

        If centerRight IsNot Nothing Then
            centerRight.Arrange(New Rect(desiredWidth - adornerWidth / 2, desiredHeight / 2 - adornerHeight / 2, adornerWidth, adornerHeight))
        End If

        If bottomCenter IsNot Nothing Then
            bottomCenter.Arrange(New Rect(desiredWidth / 2 - adornerWidth / 2, desiredHeight - adornerHeight / 2, adornerWidth, adornerHeight))
        End If

        ' Return the final size.
        Return finalSize
    End Function

    ''' <summary>
    ''' To specify the opacity value when no parent value.
    ''' </summary>
    Protected Overridable ReadOnly Property OpacityCornerValue() As Double
        Get
            Return 1
        End Get
    End Property

    ''' <summary>
    ''' Overridden. Returns the number of visual child elements for this element.
    ''' </summary>
    ''' <value></value>
    ''' <returns>The number of visual child elements for this element.</returns>
    Protected Overrides ReadOnly Property VisualChildrenCount() As Integer
        Get
            Return visualChildren.Count
        End Get
    End Property
    ''' <summary>
    ''' Overridden. Returns a child at the specified index from a collection of child elements.
    ''' </summary>
    ''' <param name="index"> The zero-based index of the requested child element in the collection.</param>
    ''' <returns>The requested child element. This should not return null; if the provided index is out of range, an exception is thrown.</returns>
    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        ' VisualCollection throws for an index outside 0 to Count - 1.
        Return visualChildren(index)
    End Function


#Region "Handlers"
    ''' <summary>
    ''' Handler for resizing from the bottom-left.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragDeltaEventArgs instance containing the event data.</param>
    Private Sub HandleBottomLeft(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Drags the left and bottom edges. Width grows by minus HorizontalChange, and Canvas.Left
        ' moves by the same amount, so the right edge stays fixed. Example: width 100 at Left 50
        ' with a change of -20 gives width 120 at Left 30.
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            ' Runs before the original sizes are read, so NaN values are replaced first.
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

            ' The thumb's DesiredSize is the smallest width allowed. The Left shift uses the
            ' clamped width, so the right edge still holds.
            newWidth = Math.Max(element.Width - args.HorizontalChange, hitThumb.DesiredSize.Width)
            ' The resizing control, which sits in the Canvas, moves. Its Canvas.Left must be set.
            ' GetLeft returns NaN otherwise, and the new Left becomes NaN.
            origLeft = Canvas.GetLeft(f_ResizingElementControl)
            element.Width = newWidth
            Canvas.SetLeft(f_ResizingElementControl, origLeft - (newWidth - origWidth))

        End If
    End Sub 'HandleBottomLeft

    ''' <summary>
    ''' Handler for resizing from the bottom-right.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragDeltaEventArgs instance containing the event data.</param>
    Private Sub HandleBottomRight(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Grows width and height by the drag amounts, with Left and Top unchanged. Example: width
        ' 100 with a change of 15 gives 115; a change of -200 clamps to the thumb's width.
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(element)

            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the width or height of an adorner.  Base size on the larger of the two.
            element.Width = Math.Max(element.Width + args.HorizontalChange, hitThumb.DesiredSize.Width)
            element.Height = Math.Max(args.VerticalChange + element.Height, hitThumb.DesiredSize.Height)
        End If

        ' Runs on every delta, even when no element or thumb was found. This is the only handler
        ' that updates handle opacity during a drag.
        SetCornersOpacity()
    End Sub 'HandleBottomRight
    Public Sub SetCornersOpacity()

        ' Base opacity on whether the thumb is inside the parent bounds.
        AddThumbOpacityLayer(bottomLeft)
        AddThumbOpacityLayer(bottomRight)
        AddThumbOpacityLayer(topLeft)
        AddThumbOpacityLayer(topRight)
        AddThumbOpacityLayer(centerRight)
        AddThumbOpacityLayer(bottomCenter)

    End Sub 'SetCornersOpacity

    ''' <summary>
    ''' Set opacity on the adoner thumb based on whether it's within parent layer bounds.
    ''' </summary>
    ''' <param name="hitThumb">The ref hitThumb.</param>
    Public Sub AddThumbOpacityLayer(ByRef hitThumb As Thumb)

        ' Check if we have a parent and managed to find a thumb.
        If (f_visualElement IsNot Nothing) And (hitThumb IsNot Nothing) Then

            Dim layerBounds As New Rect(f_visualElement.PointToScreen(New Point(0, 0)), f_visualElement.DesiredSize)

            ' Compare to see if the thumb absolute position is inside the parent layer bounds.
            If Not layerBounds.Contains(hitThumb.PointToScreen(New Point(hitThumb.ActualWidth, hitThumb.ActualHeight))) Then
                hitThumb.Opacity = 0D
            Else
                hitThumb.Opacity = OpacityCornerValue
            End If
        End If
    End Sub 'AddThumbOpacityLayer

    ''' <summary>
    ''' Handler for resizing from the top-left.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragDeltaEventArgs instance containing the event data.</param>
    Private Sub HandleTopLeft(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Both the left and top edges move. Canvas.Left and Canvas.Top shift by the growth, so the
        ' bottom-right corner stays fixed. Example: 100 x 60 at (50, 40) with a change of (-10, 5)
        ' gives 110 x 55 at (40, 45). Both Canvas offsets must be set.
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            EnforceSize(element)

            Dim origWidth As Double
            Dim newWidth As Double
            Dim origHeight As Double
            Dim newHeight As Double
            Dim origLeft As Double
            Dim origTop As Double

            origWidth = element.Width

            newWidth = Math.Max(element.Width - args.HorizontalChange, hitThumb.DesiredSize.Width)
            origLeft = Canvas.GetLeft(f_ResizingElementControl)
            element.Width = newWidth
            Canvas.SetLeft(f_ResizingElementControl, origLeft - (newWidth - origWidth))

            origHeight = element.Height

            newHeight = Math.Max(element.Height - args.VerticalChange, hitThumb.DesiredSize.Height)
            origTop = Canvas.GetTop(f_ResizingElementControl)
            element.Height = newHeight
            Canvas.SetTop(f_ResizingElementControl, origTop - (newHeight - origHeight))
        End If
    End Sub 'HandleTopLeft

    ''' <summary>
    ''' Handler for resizing from the top-right.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragDeltaEventArgs instance containing the event data.</param>
    Private Sub HandleTopRight(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Width grows to the right. Height grows upward, with Canvas.Top shifted so the bottom
        ' edge stays fixed; Canvas.Top must be set.
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            Dim origTop As Double

            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(element)

            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the width or height of an adorner.  Base size on the larger of the two.
            element.Width = Math.Max(element.Width + args.HorizontalChange, hitThumb.DesiredSize.Width)

            Dim origHeight As Double
            origHeight = element.Height
            Dim newHeight As Double
            newHeight = Math.Max(element.Height - args.VerticalChange, hitThumb.DesiredSize.Height)

            origTop = Canvas.GetTop(f_ResizingElementControl)
            element.Height = newHeight
            Canvas.SetTop(f_ResizingElementControl, origTop - (newHeight - origHeight))
        End If
    End Sub 'HandleTopRight

    ''' <summary>
    ''' Handler for resizing from bottom-center.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragDeltaEventArgs instance containing the event data.</param>
    Private Sub HandleBottomCenter(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Changes height only, with the thumb's DesiredSize height as the floor.
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            EnforceSize(element)

            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the height of an adorner.
            element.Height = Math.Max(args.VerticalChange + element.Height, hitThumb.DesiredSize.Height)

        End If
    End Sub 'HandleBottomCenter

    ''' <summary>
    ''' Handler for resizing centerRight.
    ''' </summary>
    ''' <param name="sender">The sender.</param>
    ''' <param name="args">The DragDeltaEventArgs instance containing the event data.</param>
    Private Sub HandleCenterRight(ByVal sender As Object, ByVal args As DragDeltaEventArgs)
        ' Changes width only; Canvas.Left is untouched, so the left edge stays fixed.
        Dim element As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        Dim hitThumb As Thumb = TryCast(sender, Thumb)

        If element IsNot Nothing AndAlso hitThumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(element)

            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the width of an adorner.
            element.Width = Math.Max(element.Width + args.HorizontalChange, hitThumb.DesiredSize.Width)
        End If
    End Sub 'HandleCenterRight

#End Region 'Handlers
End Class 'ResizingAdornerBase
End Namespace
