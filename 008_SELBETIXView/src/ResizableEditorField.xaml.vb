Imports SELBETIX.Core
Imports SELBETIX.Core.Actions
Imports DrawToolsLib
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports SELBETIX.Core.ListenerHookViewer
Imports SELBETIX.Core.GlobalDrawingState
Imports SELBETIX.Core.DrawingGenerals
Imports SELBETIX.Core.Shapes
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.InputListenerHook
Imports System.Windows.Input

Partial Public Class ResizableEditorField
    Inherits UserControl

#Region " Resize Fields"
    Private resizingElement As FrameworkElement
    Private parentElement As FrameworkElement = TryCast(Me.Parent, FrameworkElement)

    Public ReadOnly Property DrawCanvas() As DrawingCanvas
        Get
            Return dcPaintingField
        End Get
    End Property

    Private dragStartSize As Size
    Private dragStartPoint As Point

    ''' <summary>
    ''' A handle's drag starts from the canvas size and the mouse position of the press.
    ''' </summary>
    Private Sub ResizingGrid_DragStarted(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragStartedEventArgs)
        EnforceSize(resizingElement)
        dragStartSize = New Size(resizingElement.Width, resizingElement.Height)
        dragStartPoint = Mouse.GetPosition(DragReference)
    End Sub

    ''' <summary>
    ''' The distance the mouse has moved since the drag began, in the canvas's own units. A
    ''' thumb's DragDelta measures from the thumb itself, which the grid leaves in place or moves
    ''' by half the size change as it places the canvas, so its changes are not used.
    ''' </summary>
    Private ReadOnly Property DragOffset() As Vector
        Get
            Return Mouse.GetPosition(DragReference) - dragStartPoint
        End Get
    End Property

    ''' <summary>
    ''' The mouse is measured in the grid that holds the side window's layers, which stays in place
    ''' while a centred layer (a Top side's) moves by half the size change. The combine view's field
    ''' fills its grid and so stays in place itself.
    ''' </summary>
    Private ReadOnly Property DragReference() As IInputElement
        Get
            If EditorWindow Is Nothing Then Return Me
            Return EditorWindow.View
        End Get
    End Property

    Private Sub thmbLeftTopCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)

            ' Change the size by the amount the user drags the mouse, as long as it's larger
            ' than the width or height of an adorner, respectively. Dragging left or up grows
            ' the canvas; the grid places it, so the far edges are not held in place.
            resizingElement.Width = Math.Max(dragStartSize.Width - DragOffset.X, thumb.DesiredSize.Width)
            resizingElement.Height = Math.Max(dragStartSize.Height - DragOffset.Y, thumb.DesiredSize.Height)
        End If
    End Sub

    Private Sub thmbRightBottomCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the width or height of an adorner, respectively.
            resizingElement.Width = Math.Max(dragStartSize.Width + DragOffset.X, thumb.DesiredSize.Width)
            ' Only the size changes, so the top-left corner stays where it is.
            resizingElement.Height = Math.Max(DragOffset.Y + dragStartSize.Height, thumb.DesiredSize.Height)
        End If
    End Sub

    ''' <summary>
    ''' Width and Height read NaN while the control is auto-sized, and any drag arithmetic on
    ''' NaN stays NaN. The first drag therefore seeds them from DesiredSize. Double.Equals
    ''' treats NaN as equal to NaN, while the = operator never does, which is why Equals is used
    ''' here.
    ''' </summary>
    Protected Sub EnforceSize(ByVal fieldElement As FrameworkElement)
        If fieldElement.Width.Equals(Double.NaN) Then
            fieldElement.Width = fieldElement.DesiredSize.Width
        End If
        If fieldElement.Height.Equals(Double.NaN) Then
            fieldElement.Height = fieldElement.DesiredSize.Height
        End If
    End Sub

    ''' <summary>
    ''' This handle changes only the height: dragging up grows it, dragging down shrinks it.
    ''' </summary>
    Private Sub thmbCenterTopCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            resizingElement.Height = Math.Max(dragStartSize.Height - DragOffset.Y, thumb.DesiredSize.Height)
        End If
    End Sub

    Private Sub thmbRightTopCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the width or height of an adorner, respectively.

            resizingElement.Width = Math.Max(dragStartSize.Width + DragOffset.X, thumb.DesiredSize.Width)

            ' Width grows with a drag to the right, but height with a drag upward.
            resizingElement.Height = Math.Max(dragStartSize.Height - DragOffset.Y, thumb.DesiredSize.Height)
        End If
    End Sub

    ''' <summary>
    ''' This handle changes only the width: dragging left grows it, dragging right shrinks it.
    ''' </summary>
    Private Sub thmbLeftMiddleCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            resizingElement.Width = Math.Max(dragStartSize.Width - DragOffset.X, thumb.DesiredSize.Width)
        End If
    End Sub

    ''' <summary>
    ''' This handle changes only the width, and the height is left untouched.
    ''' </summary>
    Private Sub thmbRightMiddleCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            ' Change the size by the amount the user drags the mouse, as long as it's larger 
            ' than the width or height of an adorner, respectively.
            resizingElement.Width = Math.Max(dragStartSize.Width + DragOffset.X, thumb.DesiredSize.Width)

        End If
    End Sub

    Private Sub thmbLeftBottomCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            ' Height grows with a drag downward, while width grows with a drag to the left.
            resizingElement.Height = Math.Max(DragOffset.Y + dragStartSize.Height, thumb.DesiredSize.Height)

            resizingElement.Width = Math.Max(dragStartSize.Width - DragOffset.X, thumb.DesiredSize.Width)
        End If
    End Sub


    ''' <summary>
    ''' This handle changes only the height, growing or shrinking at the bottom.
    ''' </summary>
    Private Sub thmbCenterBottomCorner_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Primitives.Thumb = TryCast(sender, System.Windows.Controls.Primitives.Thumb)
        If resizingElement IsNot Nothing AndAlso thumb IsNot Nothing Then
            ' Ensure that the Width and Height are properly initialized after the resize.
            EnforceSize(resizingElement)
            ' Change the height by the amount the user drags the mouse, as long as it's larger 
            ' than the height of an adorner.
            resizingElement.Height = Math.Max(DragOffset.Y + dragStartSize.Height, thumb.DesiredSize.Height)
        End If
    End Sub

#End Region

#Region " Binding Properties "


    ''' <summary>
    ''' All properties are registered once per type, before any instance exists. The XAML
    ''' bindings (Path=VisibleLTCorner and the others) resolve against these names. The NaN
    ''' defaults leave the canvas's bound Width/Height auto-sized until a value is set.
    ''' </summary>
    Shared Sub New()
        AddDependencyProperty(Of Visibility)(VisibleLTCornerProperty, "VisibleLTCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleCTCornerProperty, "VisibleCTCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleRTCornerProperty, "VisibleRTCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleLMCornerProperty, "VisibleLMCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleRMCornerProperty, "VisibleRMCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleLBCornerProperty, "VisibleLBCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleCBCornerProperty, "VisibleCBCorner", Visibility.Visible)
        AddDependencyProperty(Of Visibility)(VisibleRBCornerProperty, "VisibleRBCorner", Visibility.Visible)

        AddDependencyProperty(Of Double)(FieldWidthProperty, "FieldWidth", Double.NaN)
        AddDependencyProperty(Of Double)(FieldHeightProperty, "FieldHeight", Double.NaN)
    End Sub

    ''' <summary>
    ''' The property field is passed ByRef so the registered property is written back into the
    ''' Shared field. DependencyProperty.Register throws if the same name is registered twice
    ''' for this owner, so each name may appear only once.
    ''' </summary>
    Public Shared Sub AddDependencyProperty(Of T)(ByRef DependencyValueProperty As DependencyProperty, ByVal propertyName As String, Optional ByVal defaultValue As Object = Nothing)
        Dim metadata As PropertyMetadata = New PropertyMetadata(defaultValue)
        DependencyValueProperty = DependencyProperty.Register(propertyName, GetType(T), _
                                                              GetType(ResizableEditorField), metadata)
    End Sub


    Public Shared VisibleLTCornerProperty As DependencyProperty
    Public Shared VisibleCTCornerProperty As DependencyProperty
    Public Shared VisibleRTCornerProperty As DependencyProperty
    Public Shared VisibleLMCornerProperty As DependencyProperty

    Public Shared VisibleRMCornerProperty As DependencyProperty
    Public Shared VisibleLBCornerProperty As DependencyProperty
    Public Shared VisibleCBCornerProperty As DependencyProperty
    Public Shared VisibleRBCornerProperty As DependencyProperty

    Public Shared FieldWidthProperty As DependencyProperty
    Public Shared FieldHeightProperty As DependencyProperty

    ''' <summary>
    ''' XAML bindings get and set the dependency property directly and skip this wrapper, so no
    ''' logic should be added to these accessors.
    ''' </summary>
    Public Property FieldWidth() As Double
        Get
            Return GetValue(FieldWidthProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(FieldWidthProperty, value)
        End Set
    End Property

    Public Property FieldHeight() As Double
        Get
            Return GetValue(FieldHeightProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(FieldHeightProperty, value)
        End Set
    End Property

    Public Property VisibleLTCorner() As Visibility
        Get
            Return GetValue(VisibleLTCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleLTCornerProperty, value)
        End Set
    End Property

    Public Property VisibleCTCorner() As Visibility
        Get
            Return GetValue(VisibleCTCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleCTCornerProperty, value)
        End Set
    End Property

    Public Property VisibleRTCorner() As Visibility
        Get
            Return GetValue(VisibleRTCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleRTCornerProperty, value)
        End Set
    End Property

    Public Property VisibleLMCorner() As Visibility
        Get
            Return GetValue(VisibleLMCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleLMCornerProperty, value)
        End Set
    End Property

    Public Property VisibleRMCorner() As Visibility
        Get
            Return GetValue(VisibleRMCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleRMCornerProperty, value)
        End Set
    End Property

    Public Property VisibleLBCorner() As Visibility
        Get
            Return GetValue(VisibleLBCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleLBCornerProperty, value)
        End Set
    End Property

    Public Property VisibleCBCorner() As Visibility
        Get
            Return GetValue(VisibleCBCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleCBCornerProperty, value)
        End Set
    End Property

    Public Property VisibleRBCorner() As Visibility
        Get
            Return GetValue(VisibleRBCornerProperty)
        End Get
        Set(ByVal value As Visibility)
            SetValue(VisibleRBCornerProperty, value)
        End Set
    End Property

#End Region

#Region "Create shapes"

    ''' <summary>
    ''' A new state is created on each start, capturing colours and thickness at that moment.
    ''' Later changes to the global state do not alter a shape already being drawn. Each shape
    ''' gets its own brushes. Any fractional thickness is rounded by the Integer conversion.
    ''' </summary>
    Public Function StartDrawRectangleActionParameter() As ActionState(Of RectangleState)
        actionRectangleState = New ActionState(Of RectangleState)()
        With actionRectangleState.State
            .RectangleObject = New RectangleShape()
            .PointStart = currentPoint
            .Stroke = New SolidColorBrush() With {.Color = GlobalDrawingState.BorderColor}
            .StrokeThickness = CType(GlobalDrawingState.BorderThickness, Integer)
            .Fill = New SolidColorBrush() With {.Color = GlobalDrawingState.BackgroundColor}
            .EditorWindowControl = EditorWindow
        End With
        Return actionRectangleState
    End Function

    Public Function StartDrawEllipseActionParameter() As ActionState(Of EllipseState)
        actionEllipseState = New ActionState(Of EllipseState)()
        With actionEllipseState.State
            .EllipseObject = New EllipseShape()
            .PointStart = currentPoint
            .Stroke = New SolidColorBrush() With {.Color = GlobalDrawingState.BorderColor}
            .StrokeThickness = CType(GlobalDrawingState.BorderThickness, Integer)
            .Fill = New SolidColorBrush() With {.Color = GlobalDrawingState.BackgroundColor}
            .EditorWindowControl = EditorWindow
        End With
        Return actionEllipseState
    End Function

    ''' <summary>
    ''' This reuses the rectangle state and only sets Stretch.Uniform, so the shape keeps equal
    ''' sides inside the dragged box.
    ''' </summary>
    Public Function StartDrawSquareActionParameter() As ActionState(Of RectangleState)
        actionRectangleState = StartDrawRectangleActionParameter()
        actionRectangleState.State.ShapeObject.Stretch = System.Windows.Media.Stretch.Uniform
        Return actionRectangleState
    End Function

    ''' <summary>
    ''' Like the square, this uses the ellipse state with uniform stretch so the result is a
    ''' circle.
    ''' </summary>
    Public Function StartDrawCircleActionParameter() As ActionState(Of EllipseState)
        actionEllipseState = StartDrawEllipseActionParameter()
        actionEllipseState.State.ShapeObject.Stretch = System.Windows.Media.Stretch.Uniform
        Return actionEllipseState
    End Function

    ''' <summary>
    ''' This requires a prior StartDrawRectangleActionParameter call, since actionRectangleState
    ''' is Nothing until then. The line version has the same requirement.
    ''' </summary>
    Public Function DrawRectangleActionParameter() As ActionState(Of RectangleState)
        actionRectangleState.State.PointEnd = currentPoint
        Return actionRectangleState
    End Function

    Public Function DrawEllipseActionParameter() As ActionState(Of EllipseState)
        ' Unlike rectangle and line, the ellipse state is started on demand if no start was
        ' issued.
        If (actionEllipseState Is Nothing) Then
            actionEllipseState = StartDrawEllipseActionParameter()
        End If
        actionEllipseState.State.PointEnd = currentPoint
        Return actionEllipseState
    End Function

    ''' <summary>
    ''' This returns the same state the draw calls updated, and the field is not cleared. A
    ''' later draw without a new start keeps updating this state.
    ''' </summary>
    Public Function StopDrawRectangleActionParameter() As ActionState(Of RectangleState)
        Return actionRectangleState
    End Function

    Public Function StopDrawEllipseActionParameter() As ActionState(Of EllipseState)
        Return actionEllipseState
    End Function

    Public Function StartDrawLineActionParameter() As ActionState(Of LineState)
        actionLineState = New ActionState(Of LineState)()
        With actionLineState.State
            .LineObject = New LineShape()
            .PointStart = currentPoint
            .Stroke = New SolidColorBrush() With {.Color = GlobalDrawingState.BorderColor}
            .StrokeThickness = CType(GlobalDrawingState.BorderThickness, Integer)
            .Fill = New SolidColorBrush() With {.Color = GlobalDrawingState.BackgroundColor}
            .EditorWindowControl = EditorWindow
        End With
        Return actionLineState
    End Function

    Public Function DrawLineActionParameter() As ActionState(Of LineState)
        actionLineState.State.PointEnd = currentPoint
        Return actionLineState
    End Function
    Public Function StopDrawLineActionParameter() As ActionState(Of LineState)
        Return actionLineState
    End Function


    Private actionRectangleState As ActionState(Of RectangleState)
    Private actionEllipseState As ActionState(Of EllipseState)
    Private actionLineState As ActionState(Of LineState)
    Private currentPoint As New Point()
    Private ActionNameFactory As New ResizableEditorFieldActionNamesFactory()
    Private f_editorWindow As EditorWindow
    ' Supposed to be set to StaticMovements class  from grand parent.

    Private globClickState As ButtonState = ButtonState.None
    Private buttonClickState As ButtonState = ButtonState.MouseUp

    ''' <summary>
    ''' Only the Rectangle shape type yields an object; every other type returns Nothing, which
    ''' callers must handle.
    ''' </summary>
    Private Function GetShapeObject() As Shape
        Select Case GlobalDrawingState.ShapeType
            Case SELBETIX.Core.DrawingGenerals.ShapeTypes.Rectangle
                Return New RectangleShape()
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

    ' Implement Drawing behavior

    Private Sub SetElementFocus()
        ' Actions are looked up by name, so this string must match the name the factory knows.
        factory.Execute(New CommandParameterObject("ChangeWindowFocusAction", CurrentInstance))
    End Sub

    Private Sub StartDrawingShape()
        ' The start, draw and stop action names are all derived from the same ToolType. If the
        ' tool changes mid-drag, the later steps resolve to a different tool's actions.
        factory.Execute(New CommandParameterObject(ActionNameFactory.StartDraw(GlobalDrawingState.ToolType), CurrentInstance))
    End Sub

    Private Sub ShapeResize()
        factory.Execute(New CommandParameterObject(ActionNameFactory.Draw(GlobalDrawingState.ToolType), CurrentInstance))
    End Sub

    Private Sub FinishDrawingShape()
        factory.Execute(New CommandParameterObject(ActionNameFactory.StopDraw(GlobalDrawingState.ToolType), CurrentInstance))
    End Sub

    Private factory As New WindowActionFactoryCommand

    ''' <summary>
    ''' This returns the control itself so it can be passed as the command parameter to window
    ''' actions.
    ''' </summary>
    <System.Windows.Markup.ValueSerializer(GetType(NullValueSerializer))> _
    Public ReadOnly Property CurrentInstance() As ResizableEditorField
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Loaded can fire again when the control re-enters the visual tree. The static-event
    ''' subscriptions added here are removed on Unloaded, so each load holds one of each.
    ''' </summary>
    Private Sub ResizableEditorField_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        AddHandlers()
        HelperFunctions.ApplyFillTool(DrawCanvas, True)
        ' A new layer, or one an opened project restores, draws at once with the tool, colours and
        ' width already chosen; objects it holds selected keep their own. The combine view's canvas
        ' keeps its own Move tool and colours.
        If Me.dcPaintingField.DisableSelectItems Then Return
        SetStateValuesAside()
    End Sub

    Private Sub ResizableEditorField_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        RemoveHandler ListenerHook.MouseDown, AddressOf MouseDownEventHandler_Execute
        RemoveHandler ListenerHook.MouseUp, AddressOf MouseUpEventHandler_Execute
        RemoveHandler GlobalDrawingState.DrawingStateChanged, AddressOf GlobalDrawingState_DrawingStateChanged
    End Sub

    Public Property EditorWindow As EditorWindow
        Get
            Return f_editorWindow
        End Get
        Set(ByVal value As EditorWindow)
            f_editorWindow = value
        End Set
    End Property


    Private Sub AddHandlers()
        AddHandler ListenerHook.MouseDown, AddressOf MouseDownEventHandler_Execute
        AddHandler ListenerHook.MouseUp, AddressOf MouseUpEventHandler_Execute
        AddHandler GlobalDrawingState.DrawingStateChanged, AddressOf GlobalDrawingState_DrawingStateChanged
    End Sub

    ''' <summary>
    ''' Delete is checked first. Shortcuts react only to the left Ctrl key, and right Ctrl does
    ''' not trigger them. Copy and paste here go through window actions, not straight to the
    ''' canvas.
    ''' </summary>
    Public Sub ResizableEditorField_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.Key = Key.Delete Then
            DrawCanvas.Delete()
            Return
        End If
        If e.Key = Key.C And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            factory.Execute(New CommandParameterObject("CopyAction", EditorWindow))
            Return
        End If

        If e.Key = Key.V And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            factory.Execute(New CommandParameterObject("PasteAction", EditorWindow))
            Return
        End If

        If e.Key = Key.Z And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            factory.Execute(New CommandParameterObject("UndoAction", EditorWindow))
            Return
        End If

        If e.Key = Key.Y And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            factory.Execute(New CommandParameterObject("RedoAction", EditorWindow))
            Return
        End If
    End Sub

    ''' <summary>
    ''' A left press marks a click in progress and resets buttonClickState. Any other button
    ''' clears the click state.
    ''' </summary>
    Public Sub MouseDownEventHandler_Execute(ByVal sender As Object, ByVal args As ILMouseEventArgs)
        If args.Button = System.Windows.Forms.MouseButtons.Left Then
            globClickState = ButtonState.MouseHover
            buttonClickState = ButtonState.MouseUp
        Else
            globClickState = ButtonState.None
        End If
    End Sub

    ''' <summary>
    ''' This path acts only while EditorWindow is active, so EditorWindow must be set before
    ''' hook key events arrive. Ctrl is recognised only when SysKey is exactly LeftCtrl.
    ''' </summary>
    Public Sub KeyDownEventHandler_Execute(ByVal sender As Object, ByVal args As ILKeyEventArgs)
        If EditorWindow.IsActive Then
            If args.KeyData = Key.Delete Then
                DrawCanvas.Delete()
                Return
            End If
            If args.KeyData = Key.C And args.SysKey = Key.LeftCtrl Then
                DrawCanvas.Copy()
                Return
            End If

            If args.KeyData = Key.V And args.SysKey = Key.LeftCtrl Then
                DrawCanvas.Paste()
                Return
            End If

            If args.KeyData = Key.Z And args.SysKey = Key.LeftCtrl Then
                factory.Execute(New CommandParameterObject("UndoAction", EditorWindow))
                Return
            End If

            If args.KeyData = Key.Y And args.SysKey = Key.LeftCtrl Then
                factory.Execute(New CommandParameterObject("RedoAction", EditorWindow))
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' A left release ends the click, and any other button clears the state.
    ''' </summary>
    Public Sub MouseUpEventHandler_Execute(ByVal sender As Object, ByVal args As ILMouseEventArgs)
        If args.Button = System.Windows.Forms.MouseButtons.Left Then
            globClickState = ButtonState.MouseUnHover
        Else
            globClickState = ButtonState.None
        End If
    End Sub

    ''' <summary>
    ''' The canvas clip is refreshed after a size change. The outer grid is kept at the canvas
    ''' size plus the inner grid's margin of 4 on each side, so the whole canvas shows and the
    ''' 8-wide edge thumbs sit centred on its edges.
    ''' </summary>
    Private Sub DrawingCanvas_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs)
        DirectCast(sender, DrawToolsLib.DrawingCanvas).RefreshClip()
        ResizingGrid.Width = dcPaintingField.Width + 8
        ResizingGrid.Height = dcPaintingField.Height + 8
    End Sub

    ''' <summary>
    ''' Runs after the dragged handle's own handler has resized this canvas. Every layer of the
    ''' window takes its size, in whole pixels, which the side preview crops to. The model side
    ''' keeps its type's size, which every model of that type shares and the window's saved name
    ''' holds. The combine field has no editor window and keeps its size to itself.
    ''' </summary>
    Private Sub ResizingGrid_DragDelta(ByVal sender As Object, ByVal e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        If EditorWindow Is Nothing Then Return
        Dim width As Double = Math.Round(dcPaintingField.Width)
        Dim height As Double = Math.Round(dcPaintingField.Height)
        For Each layer As ViewModels.LayerViewModel In EditorWindow.LayersVM.LayersCollection
            layer.DrawCanvas.Width = width
            layer.DrawCanvas.Height = height
        Next
    End Sub

    ''' <summary>
    ''' The disc outlines are shown only for the "Model3D_CD" model with exactly one side. When
    ''' Model is Nothing, nothing here runs and the outlines keep the XAML default, which is
    ''' visible.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        ' The handles resize the drawing canvas; DrawingCanvas_SizeChanged then fits the grid to it.
        resizingElement = dcPaintingField
        If GlobalDrawingState.Model IsNot Nothing Then
            If GlobalDrawingState.Model.ModelName = "Model3D_CD" Then
                If GlobalDrawingState.Model.ModelSides.Count = 1 Then
                    CDorDVDCircleBig.Visibility = Visibility.Visible
                    CDorDVDCircle.Visibility = Visibility.Visible
                Else
                    CDorDVDCircleBig.Visibility = Visibility.Collapsed
                    CDorDVDCircle.Visibility = Visibility.Collapsed
                End If
            Else
                CDorDVDCircleBig.Visibility = Visibility.Collapsed
                CDorDVDCircle.Visibility = Visibility.Collapsed
            End If
        End If
    End Sub

    ''' <summary>
    ''' While a selected object is read into the tool models, the canvas takes the state with its
    ''' selection set aside, so no drawn object changes.
    ''' </summary>
    Public Sub GlobalDrawingState_DrawingStateChanged(ByVal sender As Object, ByVal e As DrawingStateChangedEventArgs)
        ' The combine view's canvas, whose selection is set from its model list, keeps its own
        ' Move tool and colours.
        If Me.dcPaintingField.DisableSelectItems Then Return
        If GlobalDrawingState.IsReadingTool Then
            SetStateValuesAside()
            Return
        End If
        SetStateValuesToControls()
    End Sub

    ''' <summary>
    ''' The canvas takes the state with its selection set aside, so no drawn object changes.
    ''' </summary>
    Private Sub SetStateValuesAside()
        Dim selected As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(dcPaintingField)
        dcPaintingField.UnselectAll()
        SetStateValuesToControls()
        selected.ForEach(Sub(g) g.IsSelected = True)
    End Sub

    ''' <summary>
    ''' Every global drawing setting is copied to the canvas on any state change. An exception
    ''' at any step skips all later assignments in this list, so those keep their previous
    ''' values, and the exception does not propagate.
    ''' </summary>
    Public Sub SetStateValuesToControls()
        Try
            ' Choosing another tool drops the selection first, so the tool's settings below reach no
            ' drawn object.
            If CType(New ShapeToToolConverter().Convert(GlobalDrawingState.ToolType, Me.dcPaintingField.Tool.GetType, Nothing, System.Globalization.CultureInfo.CurrentCulture), Integer) <> Me.dcPaintingField.Tool Then
                Me.dcPaintingField.UnselectAll()
            End If
            Me.dcPaintingField.ObjectColor = BorderColor
            Me.dcPaintingField.ObjectFillColor = BackgroundColor

            Me.dcPaintingField.LineWidth = GlobalDrawingState.BorderThickness
            Me.dcPaintingField.TextFontFamilyName = CType(New FontNameConverter().Convert(GlobalDrawingState.Font, GetType(String), Nothing, System.Globalization.CultureInfo.CurrentCulture), String)
            Me.dcPaintingField.TextFontStyle = GlobalDrawingState.FontStyle
            Me.dcPaintingField.TextFontSize = GlobalDrawingState.FontSize
            Me.dcPaintingField.TextFontStretch = GlobalDrawingState.FontStretch
            Me.dcPaintingField.TextFontWeight = GlobalDrawingState.FontWeight
            Me.dcPaintingField.TextStrokeColor = StrokeColor
            Me.dcPaintingField.TextStrokeThicknes = StrokeThickness
            Me.dcPaintingField.Sides = Sides
            ' The target type passed to each converter is the runtime type of the canvas
            ' property's current value.
            Me.dcPaintingField.BrushEffect = CType(New BrushEffectConverter().Convert(BrushEffect, Me.dcPaintingField.BrushEffect.GetType, Nothing, System.Globalization.CultureInfo.CurrentCulture), Integer)
            Me.dcPaintingField.Tool = CType(New ShapeToToolConverter().Convert(GlobalDrawingState.ToolType, Me.dcPaintingField.Tool.GetType, Nothing, System.Globalization.CultureInfo.CurrentCulture), Integer)
            Me.dcPaintingField.PolyLineTip = CType(New PensilShepeTipConverter().Convert(PensilShapeTip, Me.dcPaintingField.PolyLineTip.GetType, Nothing, System.Globalization.CultureInfo.CurrentCulture), Integer)
            Me.dcPaintingField.GradientBrush = GradientModel.ResultBrush
            Me.dcPaintingField.GradientFillStartColor = GradientModel.StartColor
            Me.dcPaintingField.GradientFillEndColor = GradientModel.EndColor
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dcPaintingField_ContextMenuClicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' This assumes the event always carries ContextMenuClickedEventArgs. Only
        ' RemoveSelection is handled here, and other menu commands are ignored.
        If TryCast(e, DrawToolsLib.DrawingCanvas.ContextMenuClickedEventArgs).MenuCommand = ContextMenuCommand.RemoveSelection Then
            dcPaintingField.UnselectAll()
        End If

    End Sub


End Class
