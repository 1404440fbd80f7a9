' Hosts one drawing document as a movable, resizable window on a parent Canvas, with a stack of
' drawing layers inside EditorFieldsContainer managed through a LayersViewModel. Minimize,
' maximize and restore each rewrite the window's size bounds, its position and its resize adorner.
' Buttons, context-menu commands, keys and finished drawing commands are all sent as named actions
' through one WindowActionFactoryCommand. That factory is created only in the Loaded handler, so
' every dispatch needs Loaded to have run first. Several read-only properties build ActionState
' objects that describe this window.
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Media.Imaging
Imports SELBETIX.Core
Imports SELBETIX.Core.Controls
Imports SELBETIX.Core.Windows
Imports SELBETIX.View.Controls.UIControls
Imports SELBETIX.View.Controls.Layers
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.Commands
Imports SELBETIX.Core.Effects
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Windows.Adoners
Imports System.Windows.Input

Imports SELBETIX.Core.Actions.ActionStates

Public Class EditorWindow
    Inherits EditorWindowUIControl

    Private _IsChanged As Boolean = False
    ''' <summary>
    ''' Backing field for ImageIndex; it is public, so it can also be written without the property.
    ''' </summary>
    Public f_imageIndex  As Int32 = 0
    Private btnMinimizeReleased As Boolean = True
    ''' <summary>
    ''' Set by AddEventAdorners and read by RemoveEventAdorner, so a removal always goes to the
    ''' layer found by the most recent add.
    ''' </summary>
    Private adornerLayer As AdornerLayer
    Private adornerLayerFieldEditor As AdornerLayer
    ''' <summary>
    ''' Created in SetCommandState during Loaded; every named action in this class is run through
    ''' it.
    ''' </summary>
    Private factory As WindowActionFactoryCommand

    Private Const NormalViewStyleNameResKey As String = "NormalViewStyleName"
    Private Const ActiveViewStyleNameResKey As String = "ActiveViewStyleName"
    Private Const ActiveClickedViewStyleNameResKey As String = "ActiveClickedViewStyleName"

    ''' <summary>
    ''' Default size of a new window, and the minimum size that SetRestoreWindowStyle puts back
    ''' after maximize or minimize.
    ''' </summary>
    Private Const WindowDefaultWidth As Double = 440.0R
    Private Const WindowDefaultHeight As Double = 440.0R

    Public f_mainWindow As MainWindow
    Private f_modePanel As ModelSettingPanel
    ''' <summary>
    ''' WindowActionFactoryCommand.EditorWindow is shared, so after several windows load it holds
    ''' the last one loaded, not necessarily the focused one.
    ''' </summary>
    Private Sub SetCommandState()

        factory = New WindowActionFactoryCommand
        WindowActionFactoryCommand.EditorWindow = Me
    End Sub


    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        LayersVM = New LayersViewModel(Me, defaultLayer, EditorFieldsContainer)
        defaultLayer.EditorField.EditorWindow = Me
        ' The default layer gets the context-menu handler here; its GotMouseCapture handler is
        ' attached in Loaded through DrawCanvas.
        AddHandler defaultLayer.DrawCanvas.ContextMenuClicked, AddressOf DrawCanvas_ContextMenuClicked
    End Sub

    Overloads Property ImageIndex As Int32
        Get
            Return (f_imageIndex)
        End Get
        Set(ByVal Value As Int32)
            f_imageIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the following overridden properties wrap dependency properties registered in the
    ''' shared constructor; GetValue returns Object and is converted implicitly to the declared
    ''' type.
    ''' </summary>
    Public Overrides Property WindowName As String
        Get
            Return GetValue(WindowNameProperty)
        End Get
        Set(ByVal value As String)
            SetValue(WindowNameProperty, value)
        End Set
    End Property

    Public Overrides Property WindowTitle As String
        Get
            Return GetValue(WindowTitleProperty)
        End Get
        Set(ByVal value As String)
            SetValue(WindowTitleProperty, value)
        End Set
    End Property

    Public Overrides Property WindowWidth As Double
        Get
            Return GetValue(WindowWidthProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(WindowWidthProperty, value)
        End Set
    End Property
    Public Overrides Property WindowHeight As Double
        Get
            Return GetValue(WindowHeightProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(WindowHeightProperty, value)
        End Set
    End Property
    Public Overrides Property MaxWindowWidth As Double
        Get
            Return GetValue(MaxWindowWidthProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MaxWindowWidthProperty, value)
        End Set
    End Property
    Public Overrides Property MaxWindowHeight As Double
        Get
            Return GetValue(MaxWindowHeightProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MaxWindowHeightProperty, value)
        End Set
    End Property
    Public Overrides Property DocumentName As String
        Get
            Return GetValue(DocumentNameProperty)
        End Get
        Set(ByVal value As String)
            SetValue(DocumentNameProperty, value)
        End Set
    End Property
    Public Overrides Property MinWindowWidth As Double
        Get
            Return GetValue(MinWindowWidthProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MinWindowWidthProperty, value)
        End Set
    End Property
    Public Overrides Property MinWindowHeight As Double
        Get
            Return GetValue(MinWindowHeightProperty)
        End Get
        Set(ByVal value As Double)
            SetValue(MinWindowHeightProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Clears the selection on every layer's canvas, not only the active one; UpdateLayout makes
    ''' each canvas lay out and show the cleared state at once.
    ''' </summary>
    Public Sub UnselectAll()
        For Each layer As LayerViewModel In LayersVM.LayersCollection
            layer.DrawCanvas.UnselectAll()
            layer.DrawCanvas.UpdateLayout()
        Next
    End Sub

    ''' <summary>
    ''' The active canvas is the selected layer's canvas, or the default layer's canvas when no
    ''' layer is selected. Both accessors recreate LayersVM when it is Nothing, for example after
    ''' Close. The setter needs a selected layer, because it writes through SelectedLayer.
    ''' </summary>
    Public Overrides Property DrawCanvas As DrawToolsLib.DrawingCanvas
        Get
            If LayersVM Is Nothing Then
                LayersVM = New LayersViewModel(Me, defaultLayer, EditorFieldsContainer)
            End If

            If Not LayersVM.SelectedLayer Is Nothing Then
                Return LayersVM.SelectedLayer.DrawCanvas
            Else
                Return defaultLayer.DrawCanvas
            End If
        End Get
        Set(value As DrawToolsLib.DrawingCanvas)
            If LayersVM Is Nothing Then
                LayersVM = New LayersViewModel(Me, defaultLayer, EditorFieldsContainer)
            End If
            LayersVM.SelectedLayer.DrawCanvas = value
        End Set
    End Property

    ''' <summary>
    ''' The container of all layers and the watermark is what callers treat as the window's content.
    ''' </summary>
    Public Overrides ReadOnly Property View As System.Windows.UIElement
        Get
            Return EditorFieldsContainer
        End Get
    End Property

    ''' <summary>
    ''' Returns the window itself so bindings and action parameters can reach it; the attribute
    ''' assigns NullValueSerializer as this property's XAML value serializer.
    ''' </summary>
    <System.Windows.Markup.ValueSerializer(GetType(NullValueSerializer))>
    Public ReadOnly Property CurrentInstance As EditorWindow
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Registered with a default of True; mouse capture on a canvas and the Delete key set it to
    ''' True again.
    ''' </summary>
    Public Overrides Property IsChanged As Boolean
        Get
            Return GetValue(IsChangedProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsChangedProperty, value)
        End Set
    End Property

    Public Overrides Property LayersVM As ViewModels.LayersViewModel
        Get
            Return GetValue(LayersViewModelProperty)
        End Get
        Set(value As ViewModels.LayersViewModel)
            SetValue(LayersViewModelProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Must be set before the parameterless AddLayer runs, because that method attaches a handler
    ''' from this window.
    ''' </summary>
    Overloads Property MainWindowParent As MainWindow
        Get
            Return f_mainWindow
        End Get
        Set(ByVal Value As MainWindow)
            f_mainWindow = Value
        End Set
    End Property

    Overloads Property ModePanel As ModelSettingPanel
        Get
            Return f_modePanel
        End Get
        Set(ByVal Value As ModelSettingPanel)
            f_modePanel = Value
        End Set
    End Property

    ''' <summary>
    ''' First selected graphic on the active canvas, or Nothing when nothing is selected.
    ''' </summary>
    Overloads ReadOnly Property SelectedElement As DrawToolsLib.GraphicsBase
        Get
            Dim selectedObjects As List(Of DrawToolsLib.GraphicsBase) = DrawToolsLib.HelperFunctions.GetSelectedGraphicCollection(DrawCanvas)
            Return selectedObjects.FirstOrDefault
        End Get
    End Property

#Region "Dependency Properties"
    ''' <summary>
    ''' Registered in the shared constructor below; the instance properties above read and write
    ''' them.
    ''' </summary>
    Public Shared LayersViewModelProperty As DependencyProperty
    Public Shared IsChangedProperty As DependencyProperty
    Public Shared WindowNameProperty As DependencyProperty
    Public Shared WindowTitleProperty As DependencyProperty
    Public Shared WindowWidthProperty As DependencyProperty
    Public Shared WindowHeightProperty As DependencyProperty
    Public Shared DocumentNameProperty As DependencyProperty
    Public Shared MaxWindowWidthProperty As DependencyProperty
    Public Shared MaxWindowHeightProperty As DependencyProperty
    Public Shared MinWindowWidthProperty As DependencyProperty
    Public Shared MinWindowHeightProperty As DependencyProperty

    ''' <summary>
    ''' Each call registers one property on EditorWindow with its CLR name and default value. Names
    ''' default to "New Window", width and height to 440, and both maximum sizes to infinity.
    ''' Because the defaults live here, a window reads 440 × 440 before any state method changes its
    ''' bounds.
    ''' </summary>
    Shared Sub New()
        SELBETIX.Core.Helper.AddDependencyProperty(Of LayersViewModel, EditorWindow)(LayersViewModelProperty, "LayersVM", Nothing, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Boolean, EditorWindow)(IsChangedProperty, "IsChanged", True, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of String, EditorWindow)(WindowNameProperty, "WindowName", "New Window", Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of String, EditorWindow)(WindowTitleProperty, "WindowTitle", "New Window", Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Double, EditorWindow)(WindowWidthProperty, "WindowWidth", WindowDefaultWidth, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Double, EditorWindow)(WindowHeightProperty, "WindowHeight", WindowDefaultHeight, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of String, EditorWindow)(DocumentNameProperty, "DocumentName", "New Window", Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Double, EditorWindow)(MaxWindowWidthProperty, "MaxWindowWidth", Double.PositiveInfinity, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Double, EditorWindow)(MaxWindowHeightProperty, "MaxWindowHeight", Double.PositiveInfinity, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Double, EditorWindow)(MinWindowWidthProperty, "MinWindowWidth", Double.PositiveInfinity, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Double, EditorWindow)(MinWindowHeightProperty, "MinWindowHeight", Double.PositiveInfinity, Nothing)
    End Sub
#End Region

    ''' <summary>
    ''' Creates a layer, wires it like the default layer and inserts it into the container. Its
    ''' canvas size copies the active canvas's ActualWidth and ActualHeight at this moment; it is
    ''' not tied to later size changes.
    ''' </summary>
    Public Overrides Function AddLayer() As IEditorLayer
        Dim myEditorLayer As New EditorLayer
        myEditorLayer.EditorField.EditorWindow = Me
        ' Every new layer answers the context menu and the selection click like the default layer,
        ' and drawing on it marks the window changed.
        AddHandler myEditorLayer.DrawCanvas.ContextMenuClicked, AddressOf DrawCanvas_ContextMenuClicked
        ' The handler comes from MainWindowParent when AddHandler runs, so MainWindowParent must
        ' already be set.
        AddHandler myEditorLayer.DrawCanvas.MouseLeftButtonDown, AddressOf MainWindowParent.drawCanvas_MouseLeftButtonDown
        AddHandler myEditorLayer.DrawCanvas.GotMouseCapture, AddressOf DrawCanvas_GotMouseCapture
        myEditorLayer.DrawCanvas.Width = EditorWindow.DrawCanvas.ActualWidth
        myEditorLayer.DrawCanvas.Height = EditorWindow.DrawCanvas.ActualHeight
        ' Layers go under the watermark image, so it stays on top and the container's layers keep
        ' the order and indexes of LayersVM.LayersCollection.
        EditorFieldsContainer.Children.Insert(EditorFieldsContainer.Children.IndexOf(WaterMark), myEditorLayer)

        Return myEditorLayer
    End Function

    ''' <summary>
    ''' Shows the watermark on the default layer and on every EditorLayer in the container;
    ''' DeleteWaterMark below mirrors it with Collapsed, so the hidden watermark also takes no
    ''' layout space.
    ''' </summary>
    Public Overrides Sub AddWaterMark()
        EditorWindow.defaultLayer.EditorField.WaterMark.Visibility = Visibility.Visible
        For Each element As UIElement In EditorWindow.EditorFieldsContainer.Children
            If TypeOf (element) Is EditorLayer Then
                CType(element, EditorLayer).EditorField.WaterMark.Visibility = Visibility.Visible
            End If
        Next
        Me.UpdateLayout()
    End Sub

    Public Overrides Sub DeleteWaterMark()
        EditorWindow.defaultLayer.EditorField.WaterMark.Visibility = Visibility.Collapsed
        For Each element As UIElement In EditorWindow.EditorFieldsContainer.Children
            If TypeOf (element) Is EditorLayer Then
                CType(element, EditorLayer).EditorField.WaterMark.Visibility = Visibility.Collapsed
            End If
        Next
        Me.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Sizes a layer that already exists and inserts it below the watermark; unlike the other
    ''' overload, it attaches no handlers.
    ''' </summary>
    Public Overrides Sub AddLayer(ByVal layer As IEditorLayer)
        layer.DrawCanvas.Width = EditorWindow.DrawCanvas.ActualWidth
        layer.DrawCanvas.Height = EditorWindow.DrawCanvas.ActualHeight

        EditorFieldsContainer.Children.Insert(EditorFieldsContainer.Children.IndexOf(WaterMark), layer)
    End Sub

    ''' <summary>
    ''' Removes the layer only from the visual container; LayersVM's collection is not changed here.
    ''' </summary>
    Public Overrides Sub DeleteLayer(ByVal layer As IEditorLayer)
        EditorFieldsContainer.Children.Remove(layer)
    End Sub

    ''' <summary>
    ''' Re-applies the layout of the current state, such as after the parent changes size: it refits
    ''' to the parent when maximized, re-docks when minimized, and clamps the current size and
    ''' position into the parent when normal.
    ''' </summary>
    Public Overrides Sub Redraw()
        If Me.WindowState = WindowGenerals.WindowStates.Maximized Then
            SetMaximizeWindowStyle()
        ElseIf Me.WindowState = WindowGenerals.WindowStates.Minimized Then
            SetMinimizeWindowStyle()
        ElseIf Me.WindowState = WindowGenerals.WindowStates.Normal Then
            UpdateWindowBounds(WindowSize.size, New Point(Canvas.GetLeft(Me), Canvas.GetTop(Me)))
        End If
    End Sub

    ''' <summary>
    ''' The new size is the old size clamped to the parent. The new left is min(width + x,
    ''' parentWidth) − min(width, parentWidth), which pulls the window in just enough for its right
    ''' edge to fit. Parent 1000 wide, width 440, x 700: 1000 − 440 = 560. With x 100: 540 − 440 =
    ''' 100, unchanged. With width 1200: 1000 − 1000 = 0. Top works the same way. Parent must be a
    ''' FrameworkElement.
    ''' </summary>
    Public Sub UpdateWindowBounds(prevSize As Size, prevPosition As Point)
        Dim parentControl As FrameworkElement = Parent

        ' The offsets are stored as Integer, so fractional positions are rounded to whole units.
        Dim newLeftDelta As Integer = Math.Min((prevSize.Width + prevPosition.X), parentControl.ActualWidth) - Math.Min(prevSize.Width, parentControl.ActualWidth)
        Dim newTopDelta As Integer = Math.Min((prevSize.Height + prevPosition.Y), parentControl.ActualHeight) - Math.Min(prevSize.Height, parentControl.ActualHeight)

        WindowWidth = Math.Min(prevSize.Width, parentControl.ActualWidth)
        WindowHeight = Math.Min(prevSize.Height, parentControl.ActualHeight)

        Canvas.SetLeft(Me, newLeftDelta)
        Canvas.SetTop(Me, newTopDelta)
    End Sub

    ''' <summary>
    ''' The control must be a Border. Its own Resources hold the key under styleResKeyName, and that
    ''' key is then looked up through this window's resources. FindResource throws when the key is
    ''' not found.
    ''' </summary>
    Private Sub SetControlStyle(ByRef control As Object, ByVal styleResKeyName As String)
        If control IsNot Nothing Then
            Dim value As Object = CType(control, Border).Resources.Item(styleResKeyName)
            If value IsNot Nothing Then
                Dim style As Object = Me.FindResource(value)
                If style IsNot Nothing Then
                    CType(control, Border).Style = CType(style, Style)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a new resize adorner each time it is called, bound to ctrlResizedWindow; it resizes
    ''' this window inside its parent.
    ''' </summary>
    Private Sub CreateEventAdorners()
        windowResizeAdorner = New ResizingAdorner(ctrlResizedWindow)
        windowResizeAdorner.ParentElementControl = Parent
        windowResizeAdorner.ResizingElementControl = Me
    End Sub

    Private Sub AddEventAdorners(ByVal adornerControlElement As UIElement, ByVal adorner As System.Windows.Documents.Adorner)
        ' GetAdornerLayer finds a layer only when the element sits in a visual tree with an
        ' adorner layer above it, so this call belongs in Loaded or later.
        adornerLayer = AdornerLayer.GetAdornerLayer(adornerControlElement)
        adornerLayer.Add(adorner)
    End Sub

    Private Sub RemoveEventAdorner(ByVal adorner As System.Windows.Documents.Adorner)
        adornerLayer.Remove(adorner)
    End Sub

    ''' <summary>
    ''' Moves the window by a drag delta. An unset Canvas.Left or Top is NaN and is treated as 0.
    ''' The result is clamped to 0 and then to parent size minus own size. Parent 1000 wide, window
    ''' 440, left 500, drag +100: 600 becomes 560. When the window is wider than its parent, the
    ''' second clamp wins and the value goes below 0.
    ''' </summary>
    Private Sub SetControlPosition(ByVal xDelta As Double, ByVal yDelta As Double)
        Dim xPos As Double = IIf(Double.IsNaN(Canvas.GetLeft(Me)), xDelta, Canvas.GetLeft(Me) + xDelta)
        Dim yPos As Double = IIf(Double.IsNaN(Canvas.GetTop(Me)), yDelta, Canvas.GetTop(Me) + yDelta)

        xPos = IIf(xPos > 0, xPos, 0)
        yPos = IIf(yPos > 0, yPos, 0)

        xPos = IIf(xPos < TryCast(Me.Parent, FrameworkElement).ActualWidth - Me.ActualWidth, xPos, TryCast(Me.Parent, FrameworkElement).ActualWidth - Me.ActualWidth)
        yPos = IIf(yPos < TryCast(Me.Parent, FrameworkElement).ActualHeight - Me.ActualHeight, yPos, TryCast(Me.Parent, FrameworkElement).ActualHeight - Me.ActualHeight)

        Canvas.SetLeft(Me, xPos)
        Canvas.SetTop(Me, yPos)

    End Sub

    ''' <summary>
    ''' Called from mouse capture changes, GotFocus and clicks on the editor field, so any
    ''' interaction with the window requests the focus change.
    ''' </summary>
    Private Sub SetElementFocus()
        factory.Execute(New CommandParameterObject("ChangeWindowFocusAction", Me.CurrentInstance))
    End Sub

    ''' <summary>
    ''' Chooses the action by the button's Name; a button with any other name does nothing.
    ''' </summary>
    Private Sub ExecuteClickCommandAction(ByVal button As ContextButton)
        Select Case button.Name
            Case "cbMinimize"
                factory.Execute(New CommandParameterObject("MinimizeEditorWindowAction", Me))
            Case "cbMaximize"
                factory.Execute(New CommandParameterObject("MaximizeRestoreEditorWindowAction", Me))
        End Select
    End Sub

    Private Sub cbMinimize_ButtonClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ExecuteClickCommandAction(cbMinimize)
    End Sub

    Private Sub cbMaximize_ButtonClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        ExecuteClickCommandAction(cbMaximize)
    End Sub

    ''' <summary>
    ''' Restore bounds are stored only when leaving Normal, so maximizing a minimized window keeps
    ''' the earlier normal bounds. WindowState is read before MyBase.Maximize is called. The button
    ''' then shows the restore icon.
    ''' </summary>
    Public Overrides Sub Maximize()
        If Me.WindowState = WindowGenerals.WindowStates.Normal Then
            StoreRestoreStyle()
        End If
        SetMaximizeWindowStyle()
        ApplyRestoredIconStyle()


        MyBase.Maximize()
    End Sub

    ''' <summary>
    ''' Setting min and max to the parent size fixes the window to exactly fill the parent, and
    ''' removing the resize adorner stops drag-resizing; Redraw reuses this method to refit after
    ''' the parent resizes.
    ''' </summary>
    Public Sub SetMaximizeWindowStyle()
        Dim parentControl As FrameworkElement = Parent

        WindowWidth = parentControl.ActualWidth
        WindowHeight = parentControl.ActualHeight

        MinWindowWidth = parentControl.ActualWidth
        MinWindowHeight = parentControl.ActualHeight
        MaxWindowWidth = parentControl.ActualWidth
        MaxWindowHeight = parentControl.ActualHeight
        ctrlResizedWindow.MaxWidth = MaxWindowWidth
        ctrlResizedWindow.MaxHeight = MaxWindowHeight

        Canvas.SetLeft(Me, 0)
        Canvas.SetTop(Me, 0)

        cbMinimize.IsEnabled = True

        RemoveEventAdorner(windowResizeAdorner)
    End Sub

    ''' <summary>
    ''' As with Maximize, restore bounds are stored only from Normal, and the state is read before
    ''' the base call.
    ''' </summary>
    Public Overrides Sub Minimize()

        If Me.WindowState = WindowGenerals.WindowStates.Normal Then
            StoreRestoreStyle()
        End If
        SetMinimizeWindowStyle()

        MyBase.Minimize()
    End Sub

    ''' <summary>
    ''' Restores size and adorner first, then switches the button back to the maximize icon.
    ''' </summary>
    Public Overrides Sub Restore()

        SetRestoreWindowStyle()

        ApplyMaximizedIconStyle()

        MyBase.Restore()
    End Sub

    Public Overrides Sub Close()
        MyBase.Close()
        ' After the base close, LayersVM is cleared; a later read of DrawCanvas would build a new
        ' LayersViewModel.
        LayersVM = Nothing
        MyBase.Close()
        LayersVM = Nothing
    End Sub
    Public Sub SetRestoreWindowStyle()
        ' restoreSize and restorePosition are what StoreRestoreStyle saved; they are clamped into
        ' the parent in case it has shrunk since.
        UpdateWindowBounds(restoreSize.size, restorePosition.point)

        MinWindowWidth = WindowDefaultWidth
        MinWindowHeight = WindowDefaultHeight
        MaxWindowWidth = Double.PositiveInfinity
        MaxWindowHeight = Double.PositiveInfinity

        ctrlResizedWindow.MaxWidth = MaxWindowWidth
        ctrlResizedWindow.MaxHeight = MaxWindowHeight

        cbMinimize.IsEnabled = True

        ' Maximize and minimize removed the resize adorner, so a new one is built and attached;
        ' the removed one is not reused.
        CreateEventAdorners()
        AddEventAdorners(ctrlResizedWindow, windowResizeAdorner)
    End Sub

    ''' <summary>
    ''' The height is recomputed on every minimize, the width stays 300, and the left step of 20
    ''' spaces docked windows apart.
    ''' </summary>
    Dim MINIMIZED_WINDOW_HEIGHT As Double = 21
    Dim MINIMIZED_WINDOW_WIDTH As Double = 300
    Dim WindowDefaultWindowLeftDelta As Double = 20
    Public Sub SetMinimizeWindowStyle()
        ' Title-bar row height plus the top and bottom border, so only the caption strip stays
        ' visible.
        MINIMIZED_WINDOW_HEIGHT = rowContex.ActualHeight + bEditorWindow.BorderThickness.Top + bEditorWindow.BorderThickness.Bottom

        MinWindowHeight = MINIMIZED_WINDOW_HEIGHT
        MinWindowWidth = MINIMIZED_WINDOW_WIDTH
        WindowHeight = MINIMIZED_WINDOW_HEIGHT
        WindowWidth = MINIMIZED_WINDOW_WIDTH

        MaxWindowWidth = MINIMIZED_WINDOW_WIDTH
        MaxWindowHeight = MINIMIZED_WINDOW_HEIGHT

        Me.VerticalAlignment = System.Windows.VerticalAlignment.Bottom
        ctrlResizedWindow.MaxWidth = MaxWindowWidth
        ctrlResizedWindow.MaxHeight = MaxWindowHeight

        cbMinimize.IsEnabled = False

        ' Called before MyBase.Minimize, so WindowState is still the prior state; from Redraw
        ' while already Minimized, neither branch matches and the icons stay as they are.
        SetMaximizeRestoreButtonStyle()
        RemoveEventAdorner(windowResizeAdorner)


        ' Docks the window at the parent's bottom edge. The column count is floor((parentWidth −
        ' 300) / 20); for parent 1000 that is 35. The index counts all children of the parent
        ' Canvas. Index 10 is not above 35, so left = 10 × 20 = 200. Index 50 gives DivRem(50, 35)
        ' = 1, so left = 20. With no columns, left is 0.
        If TypeOf (Me.Parent) Is Canvas Then
            Canvas.SetTop(Me, CType(Me.Parent, Canvas).ActualHeight - WindowHeight)

            Dim minimisedWindowIndex As Integer = CType(Me.Parent, Canvas).Children.IndexOf(Me)
            Dim divisionRes As Integer = 0
            Dim columnNumber As Integer = Math.Floor((CType(Me.Parent, Canvas).ActualWidth - WindowWidth) / WindowDefaultWindowLeftDelta)

            If columnNumber > 0 Then
                Dim resMod As Integer = 0
                ' IIf evaluates both branches, so DivRem runs even when the index is used
                ' directly; the columnNumber > 0 check keeps the divisor non-zero.
                divisionRes = IIf(minimisedWindowIndex > columnNumber, Math.DivRem(minimisedWindowIndex, columnNumber, resMod), minimisedWindowIndex)
            End If
            Canvas.SetLeft(Me, divisionRes * (WindowDefaultWindowLeftDelta))
        End If

    End Sub

    Private Sub SetMaximizeRestoreButtonStyle()
        If Me.WindowState = WindowGenerals.WindowStates.Maximized Then
            ApplyMaximizedIconStyle()
        ElseIf Me.WindowState = WindowGenerals.WindowStates.Normal Then
            ApplyRestoredIconStyle()
        End If
    End Sub

    ''' <summary>
    ''' Applies the maximize look when each style is found. The three style names are always set so
    ''' that hover and pressed states also use maximize styles. ApplyRestoredIconStyle below does
    ''' the same with restore styles.
    ''' </summary>
    Private Sub ApplyMaximizedIconStyle()
        Dim value As Object = FindResourceObject(Of EditorWindow)(Me, "EditorContextMaximizeButton")
        If value IsNot Nothing Then
            cbMaximize.ButtonViewStyle = CType(value, Style)

        End If

        value = FindResourceObject(Of EditorWindow)(Me, "EditorContextMaximizeIcon")
        If value IsNot Nothing Then
            cbMaximize.ButtonIconStyle = CType(value, Style)

        End If

        cbMaximize.NormalViewStyleName = "EditorContextMaximizeButton"
        cbMaximize.ActiveViewStyleName = "EditorContextMaximizeButtonActive"
        cbMaximize.ActiveClickedViewStyleName = "EditorContextMaximizeButtonActiveClicked"
    End Sub

    Private Sub ApplyRestoredIconStyle()

        Dim value As Object = FindResourceObject(Of EditorWindow)(Me, "EditorContextRestoreButton")
        If Not value Is Nothing Then
            cbMaximize.ButtonViewStyle = CType(value, Style)

        End If

        value = FindResourceObject(Of EditorWindow)(Me, "EditorContextRestoreIcon")
        If Not value Is Nothing Then
            cbMaximize.ButtonIconStyle = CType(value, Style)

        End If

        cbMaximize.NormalViewStyleName = "EditorContextRestoreButton"
        cbMaximize.ActiveViewStyleName = "EditorContextRestoreButtonActive"
        cbMaximize.ActiveClickedViewStyleName = "EditorContextRestoreButtonActiveClicked"

    End Sub


    ''' <summary>
    ''' The adorner is attached here because the visual tree exists only once loaded. Each handler
    ''' is removed before it is added, so a second Loaded on the same window leaves one
    ''' subscription, not two. DrawCanvas is the active canvas at load time.
    ''' </summary>
    Public Sub EditorWindow_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        CreateEventAdorners()
        AddEventAdorners(ctrlResizedWindow, windowResizeAdorner)
        SetCommandState()
        RemoveHandler Me.FocusWindowChanged, AddressOf EditorWindow_FocusWindowChanged
        AddHandler Me.FocusWindowChanged, AddressOf EditorWindow_FocusWindowChanged

        RemoveHandler DrawCanvas.GotMouseCapture, AddressOf DrawCanvas_GotMouseCapture
        AddHandler DrawCanvas.GotMouseCapture, AddressOf DrawCanvas_GotMouseCapture


        ' CommandExecuted is a shared event on HelperFunctions, raised for every canvas; each
        ' window stacks FinishDravingCanvasAction only for commands on its own active canvas.
        ' Unloaded removes the handler, so a closed window is no longer held or called.
        RemoveHandler DrawToolsLib.HelperFunctions.CommandExecuted, AddressOf EditorWindow_NewObjectAdded
        AddHandler DrawToolsLib.HelperFunctions.CommandExecuted, AddressOf EditorWindow_NewObjectAdded
    End Sub

    Private Sub EditorWindow_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        RemoveHandler DrawToolsLib.HelperFunctions.CommandExecuted, AddressOf EditorWindow_NewObjectAdded
    End Sub

    ''' <summary>
    ''' Any mouse capture on the canvas marks the document changed, even if no edit follows.
    ''' </summary>
    Public Sub DrawCanvas_GotMouseCapture(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Me.IsChanged = True
    End Sub

    ''' <summary>
    ''' Only copy, cut and paste are handled; other menu commands are ignored. The action names are
    ''' passed to the factory exactly as written.
    ''' </summary>
    Public Sub DrawCanvas_ContextMenuClicked(sender As Object, e As DrawToolsLib.DrawingCanvas.ContextMenuClickedEventArgs)
        Select Case e.MenuCommand
            Case DrawToolsLib.ContextMenuCommand.cmdCopy
                factory.Execute(New CommandParameterObject("CopyAction", Me.CurrentInstance))
            Case DrawToolsLib.ContextMenuCommand.cmdCut
                factory.Execute(New CommandParameterObject("CutActionName", Me.CurrentInstance))
            Case DrawToolsLib.ContextMenuCommand.cmdPaste
                factory.Execute(New CommandParameterObject("PasteAction", Me.CurrentInstance))
        End Select

    End Sub

    Public Sub EditorWindow_NewObjectAdded(sender As Object, e As DrawToolsLib.HelperFunctions.CommandExecutedEventArgs)

        ' DrawCanvas is read when the event arrives, so after a layer switch only the newly
        ' selected canvas counts.
        If sender Is DrawCanvas Then
            factory.Execute(New CommandParameterObject("FinishDravingCanvasAction", Me.CurrentInstance))
        End If

    End Sub

    ''' <summary>
    ''' Each read builds a new ActionState, so every action gets its own object describing this
    ''' window and its drawing panel.
    ''' </summary>
    Public ReadOnly Property FinishDravingCanvasActionParameter As ActionState(Of EditorWindowState)
        Get
            Dim param As New ActionState(Of EditorWindowState)
            param.State.EditorWindowControl = Me
            param.State.DrawingPanel = Me.DrawFieldPanel

            Return param
        End Get
    End Property

    Public ReadOnly Property EditorWindowParameter As ActionState(Of EditorWindowState)
        Get

            Dim param As New ActionState(Of EditorWindowState)
            param.State.EditorWindowControl = Me
            param.State.DrawingPanel = Me.DrawFieldPanel
            ' Captures the active canvas's background at the moment the property is read.
            param.State.DrawingFieldBackGround = DrawCanvas.Background

            Return param
        End Get
    End Property

    Public ReadOnly Property ExecuteActionStateParameter As ActionState(Of ExecuteActionState)
        Get
            Dim param As New ActionState(Of ExecuteActionState)
            param.State.EditorWindowControl = Me
            ' One step per execution for the action that reads this state.
            param.State.MoveStepsCount = 1

            Return param
        End Get
    End Property

    ''' <summary>
    ''' Only the window becoming active sets itself as the main view model's selected window; both
    ''' activating and deactivating windows update their look.
    ''' </summary>
    Public Sub EditorWindow_FocusWindowChanged(sender As Object, e As SELBETIX.Core.Windows.FocusWindowChangedEventArgs)
        If e.IsActive Then
            LayersVM.MainVM.SelectedEditoWindow = Me
        End If
        SetActiveStatusStyle(e.IsActive)
    End Sub

    ''' <summary>
    ''' The thumb and the label share one style key per state. Whatever FindResourceObject returns
    ''' is assigned, so a missing key leaves the element with no style.
    ''' </summary>
    Private Sub SetActiveStatusStyle(ByVal isActive As Boolean)
        If isActive = True Then
            bEditorWindow.Style = FindResourceObject(Of EditorWindow)(Me, "EditorWindowStye")
            bEditorMainContextBorer.Style = FindResourceObject(Of EditorWindow)(Me, "EditorContextBorerStyle")
            thbEditorContextThumb.Style = FindResourceObject(Of EditorWindow)(Me, "EditorContextThumbStyle")
            thbEditorContextLabel.Style = FindResourceObject(Of EditorWindow)(Me, "EditorContextThumbStyle")

        Else
            bEditorWindow.Style = FindResourceObject(Of EditorWindow)(Me, "EditorWindowStyeNonActive")
            bEditorMainContextBorer.Style = FindResourceObject(Of EditorWindow)(Me, "EditorContextBorerStyleNonActive")
            thbEditorContextThumb.Style = FindResourceObject(Of EditorWindow)(Me, "EditorContextThumbStyleNonActive")
            thbEditorContextLabel.Style = FindResourceObject(Of EditorWindow)(Me, "EditorContextThumbStyleNonActive")
        End If
    End Sub

    ''' <summary>
    ''' Dragging the title thumb moves the window by the drag deltas, clamped inside the parent.
    ''' </summary>
    Private Sub Thumb_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        SetControlPosition(e.HorizontalChange, e.VerticalChange)
    End Sub

    Private Sub EditorWindow_IsMouseCaptureWithinChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        SetElementFocus()
    End Sub

    Private Sub EditorWindow_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs)
        SetElementFocus()
    End Sub

    ''' <summary>
    ''' Describes only the window, with no panel or background.
    ''' </summary>
    Public Function EditorWindowActionParameter() As ActionState(Of EditorWindowState)

        Dim param As New ActionState(Of EditorWindowState)
        param.State.EditorWindowControl = Me

        Return param
    End Function

    Public Function EditorWindowWithContainerParameter() As ActionState(Of EditorWindowWithContainerState)

        Dim param As New ActionState(Of EditorWindowWithContainerState)
        param.State.EditorWindowControl = Me
        ' This parameter can only be built when the window sits directly on a Canvas; otherwise a
        ' general exception is thrown.
        If TypeOf (Me.Parent) Is Canvas Then
            param.State.FieldContainer = CType(Me.Parent, Canvas)
        Else
            Throw New System.Exception()
        End If

        Return param
    End Function

    Public ReadOnly Property SelectPointTipActionParameter As ActionState(Of GlobalDrawingActionState)
        Get
            Dim param As New ActionState(Of GlobalDrawingActionState)
            param.State.penType = DrawingGenerals.PenType.Pointer
            ' Each read loads a new bitmap from the application's resources through a pack URI.
            param.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/TipPoint.png"))

            Return param
        End Get
    End Property

    ''' <summary>
    ''' Only the left Ctrl key counts for the shortcuts. Only Delete sets IsChanged directly; the
    ''' other actions go through the factory or the active canvas.
    ''' </summary>
    Private Sub EditorWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If e.Key = Key.Delete Then
            'Delete
            DrawCanvas.Delete()
            Me.IsChanged = True
        ElseIf e.Key = Key.C And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            'Copy
            factory.Execute(New CommandParameterObject("CopyAction", Me))
        ElseIf e.Key = Key.A And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            'SelectAll
            DrawCanvas.SelectAll()
        ElseIf e.Key = Key.D And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            'UnselectAll
            DrawCanvas.UnselectAll()
        ElseIf e.Key = Key.V And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            'Paste
            factory.Execute(New CommandParameterObject("PasteAction", Me))
        ElseIf e.Key = Key.Z And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            'Undo
            factory.Execute(New CommandParameterObject("UndoAction", Me))
        ElseIf e.Key = Key.Y And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) Then
            ' Redo
            factory.Execute(New CommandParameterObject("RedoAction", Me))
        ElseIf e.Key = Key.Escape Then
            'Escape
            Escape_KeyDown()
        End If

    End Sub

    ''' <summary>
    ''' Ends any drawing in progress, asks the main window to drop its current tool selection, and
    ''' then clears the active canvas's selection, in that order.
    ''' </summary>
    Private Sub Escape_KeyDown()
        factory.Execute(New CommandParameterObject("FinishDravingCanvasAction", Me))
        factory.Execute(New CommandParameterObject("SelectNoneActionName", WindowActionFactoryCommand.MainWindow))
        DrawCanvas.UnselectAll()

    End Sub

    Private Sub refEditorField_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        SetElementFocus()
    End Sub

    Private Sub ctrlResizedWindow_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
    End Sub

#Region "Adorners"
    ''' <summary>
    ''' Replaced by CreateEventAdorners on load and on every restore.
    ''' </summary>
    Private windowResizeAdorner As ResizingAdorner
#End Region

    ''' <summary>
    ''' Public field; the SelectedElement property reads the active canvas and does not use this
    ''' field.
    ''' </summary>
    Public f_selectedElement As DrawToolsLib.GraphicsBase

End Class
