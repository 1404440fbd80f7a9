' Provides the shared base for editor windows: an abstract UserControl that keeps window geometry
' and state, document status, a zoom level and an undo/redo cursor over an ActionStack. Actions
' reach the stack through AddTopAction, and the stack's AddActionEvent runs
' ActionsStack_AddActionEvent, which drops the redo tail, folds a layer addition into one
' AddLayerAction and moves f_StackPosition to the top. Undo and Redo then walk that cursor,
' calling each action's own Undo or Redo. AddLayerAction steps are the exception: for them the
' window moves layer view models between LayersVM and StackLayers itself. Graphic places WPF
' rectangles, ellipses and lines on the window's DrawFieldPanel, and the interfaces and small
' types after it define the contracts these classes use.
Option Strict On
Option Explicit On

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.Actions.MenuActions
Imports DrawToolsLib

Namespace Windows

    Public MustInherit Class EditorWindowBase
        Inherits System.Windows.Controls.UserControl
        Implements IEditorWindow
        Implements IEditorDocument

        ''' <summary>
        ''' Created on first read of ActionsStack together with its AddActionEvent subscription. A
        ''' stack assigned through the setter is stored as it is, without that subscription, so
        ''' pushes onto it do not move f_StackPosition.
        ''' </summary>
        Private f_actionsStack As Actions.ActionStack
        Public Property ActionsStack() As Actions.ActionStack Implements IEditorWindow.ActionsStack
            Get
                If (f_actionsStack Is Nothing) Then
                    f_actionsStack = New Actions.ActionStack
                    RemoveHandler f_actionsStack.AddActionEvent, AddressOf ActionsStack_AddActionEvent
                    AddHandler f_actionsStack.AddActionEvent, AddressOf ActionsStack_AddActionEvent
                End If
                Return f_actionsStack
            End Get
            Set(ByVal value As Actions.ActionStack)
                f_actionsStack = value
            End Set
        End Property

        Public ReadOnly Property Id() As Guid Implements IEditorWindow.Id
            Get
                Return f_id
            End Get
        End Property

        Private f_id As Guid = System.Guid.NewGuid()
        Private f_WindowName As String = String.Empty
        Private f_WindowTitle As String = String.Empty
        Private f_IndexId As IntegerRef = IntegerRef.Nill
        Private f_IsActive As Boolean = False

        ''' <summary>
        ''' Current zoom factor, changed only by ScaleDrawField; 1 means no scaling.
        ''' </summary>
        Private f_ScaleValue As Double = 1

        Private f_MinWindowWidth As Double = 0
        Private f_MinWindowHeight As Double = 0
        ''' <summary>
        ''' Maximum sizes start at positive infinity, meaning no upper limit, while minimums and the
        ''' current size start at 0.
        ''' </summary>
        Private f_MaxWindowWidth As Double = Double.PositiveInfinity
        Private f_MaxWindowHeight As Double = Double.PositiveInfinity
        Private f_WindowWidth As Double = 0
        Private f_WindowHeight As Double = 0

        Private f_WindowState As WindowGenerals.WindowStates = WindowGenerals.WindowStates.Normal
        Private f_WindowPreviousState As WindowGenerals.WindowStates = WindowGenerals.WindowStates.Normal

        Public Overridable Property WindowName() As String Implements IEditorWindow.WindowName
            Get
                Return f_WindowName
            End Get
            Set(ByVal value As String)
                f_WindowName = value
            End Set
        End Property

        Public Overridable Property WindowTitle() As String Implements IEditorWindow.WindowTitle
            Get
                Return f_WindowTitle
            End Get
            Set(ByVal value As String)
                f_WindowTitle = value
            End Set
        End Property


        Public Overridable Property IndexId() As IntegerRef Implements IEditorWindow.IndexId
            Get
                Return f_IndexId
            End Get
            Set(ByVal value As IntegerRef)
                f_IndexId = value
            End Set
        End Property

        Public Overridable Property IsActive() As Boolean Implements IEditorWindow.IsActive
            Get
                Return f_IsActive
            End Get
            Set(ByVal value As Boolean)
                f_IsActive = value
            End Set
        End Property

        Public Overridable ReadOnly Property ScaleValue() As Double Implements IEditorWindow.ScaleValue
            Get
                Return f_ScaleValue
            End Get
        End Property

        ''' <summary>
        ''' With MinScaleValue 1 and MaxScaleValue 8, ScaleDrawField accepts factors from 1 to 8
        ''' inclusive, so 0.5 or 10 leave the zoom unchanged. Subclasses can override both to change
        ''' the range.
        ''' </summary>
        Public Overridable ReadOnly Property MinScaleValue() As Double
            Get
                Return 1
            End Get
        End Property

        Public Overridable ReadOnly Property MaxScaleValue() As Double
            Get
                Return 8
            End Get
        End Property

        ''' <summary>
        ''' Stores the new active state and raises FocusWindowChanged with that same state, so
        ''' listeners see True on activation and False on deactivation.
        ''' </summary>
        Public Overridable Sub ActivateWindow(ByVal isActivate As Boolean) Implements IEditorWindow.ActivateWindow
            f_IsActive = isActivate
            Me.OnFocusWindowChanged(Me, New FocusWindowChangedEventArgs(f_IsActive))
        End Sub

        ''' <summary>
        ''' Each read builds a new SizeRef from WindowWidth and WindowHeight, so editing the
        ''' returned object does not resize the window. Writes copy its width and height back
        ''' through the overridable properties.
        ''' </summary>
        Public Overridable Property WindowSize() As SizeRef
            Get
                Return New SizeRef(WindowWidth, WindowHeight)
            End Get
            Set(ByVal value As SizeRef)
                WindowWidth = value.size.Width
                WindowHeight = value.size.Height
            End Set
        End Property

        ''' <summary>
        ''' The base always reports no changes and ignores assignments. Close decides whether to
        ''' prompt from DocumentStatus, not from this property.
        ''' </summary>
        Public Overridable Property IsChanged() As Boolean Implements IEditorWindow.IsChanged
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)

            End Set
        End Property

        ''' <summary>
        ''' Canvas.Left and Canvas.Top are NaN until set, and each NaN coordinate falls back to 0,
        ''' so a window never placed on a Canvas reports (0, 0).
        ''' </summary>
        Public Overridable ReadOnly Property WindowPosition() As PointRef
            Get
                Dim X As Double = 0
                Dim Y As Double = 0
                If (Not Double.IsNaN(System.Windows.Controls.Canvas.GetLeft(Me))) Then
                    X = System.Windows.Controls.Canvas.GetLeft(Me)
                End If
                If (Not Double.IsNaN(System.Windows.Controls.Canvas.GetTop(Me))) Then
                    Y = System.Windows.Controls.Canvas.GetTop(Me)
                End If
                Return New PointRef With {.point = New System.Windows.Point(X, Y)}
            End Get
        End Property

        Public Overridable Property MinWindowWidth() As Double Implements IEditorWindow.MinWindowWidth
            Get
                Return f_MinWindowWidth
            End Get
            Set(ByVal Value As Double)
                f_MinWindowWidth = Value
            End Set
        End Property

        Public Overridable Property MinWindowHeight() As Double Implements IEditorWindow.MinWindowHeight
            Get
                Return f_MinWindowHeight
            End Get
            Set(ByVal Value As Double)
                f_MinWindowHeight = Value
            End Set
        End Property

        Public Overridable Property MaxWindowWidth() As Double Implements IEditorWindow.MaxWindowWidth
            Get
                Return f_MaxWindowWidth
            End Get
            Set(ByVal Value As Double)
                f_MaxWindowWidth = Value
            End Set
        End Property

        Public Overridable Property MaxWindowHeight() As Double Implements IEditorWindow.MaxWindowHeight
            Get
                Return f_MaxWindowHeight
            End Get
            Set(ByVal Value As Double)
                f_MaxWindowHeight = Value
            End Set
        End Property

        Public Overridable Property WindowWidth() As Double Implements IEditorWindow.WindowWidth
            Get
                Return f_WindowWidth
            End Get
            Set(ByVal Value As Double)
                f_WindowWidth = Value
            End Set
        End Property

        Public Overridable Property WindowHeight() As Double Implements IEditorWindow.WindowHeight
            Get
                Return f_WindowHeight
            End Get
            Set(ByVal Value As Double)
                f_WindowHeight = Value
            End Set
        End Property

        Public Overridable Property WindowState() As WindowGenerals.WindowStates Implements IEditorWindow.WindowState
            Get
                Return f_WindowState
            End Get
            Set(ByVal Value As WindowGenerals.WindowStates)
                f_WindowState = Value
            End Set
        End Property

        Public Overridable Property WindowPreviousState() As WindowGenerals.WindowStates Implements IEditorWindow.WindowPreviousState
            Get
                Return f_WindowPreviousState
            End Get
            Set(ByVal Value As WindowGenerals.WindowStates)
                f_WindowPreviousState = Value
            End Set
        End Property

        ''' <summary>
        ''' Reading this creates the stack and its event subscription if none exists yet.
        ''' </summary>
        Public ReadOnly Property ActionsStackLength() As Integer
            Get
                Return Me.ActionsStack.StackLength
            End Get
        End Property

        ''' <summary>
        ''' Index of the last applied action, the undo/redo cursor. Actions at 0 to f_StackPosition
        ''' are applied, those above it are undone and can be redone, and -1 means nothing is left
        ''' to undo.
        ''' </summary>
        Private f_StackPosition As Integer = -1
        Public ReadOnly Property StackPosition() As Integer
            Get
                Return Me.f_StackPosition
            End Get
        End Property


        ''' <summary>
        ''' Sets the cursor directly, with no range check and no change to the stack.
        ''' </summary>
        Protected Sub ChangeStackPosition(ByVal value As Integer)
            Me.f_StackPosition = value
        End Sub


        ''' <summary>
        ''' Runs after each action is pushed onto the stack. While LayerAdded is set, the pushed
        ''' action (the one the layers view model pushes right after adding a layer) is replaced
        ''' by a single AddLayerAction, so adding a layer becomes one undo step. Example: the push
        ''' raises the length from 2 to 3; afterwards one AddLayerAction sits at index 2.
        ''' </summary>
        Protected Sub ActionsStack_AddActionEvent(ByVal sender As Object, ByVal e As System.EventArgs)
            ' Steps undone before this push can no longer be redone (the canvas drops its own redo
            ' history on a new step too), so they are taken out from under the pushed action.
            While Me.f_StackPosition < ActionsStack.StackLength - 2
                ' Each RemoveAt just above the cursor shifts later entries down, so the loop stops
                ' once only the pushed action is above it. Example: length 5, cursor 1: the
                ' entries at 2 and 3 go, leaving length 3 with the new action at index 2.
                ActionsStack.Stack.RemoveAt(Me.f_StackPosition + 1)
            End While
            ' The cursor moves onto the pushed action, the last element of the sender's stack.
            Me.f_StackPosition = DirectCast(sender, ActionStack).StackLength - 1
            If (Me.LayerAdded = True) Then
                ' The pushed action is dropped here and an AddLayerAction is appended in its place
                ' below.
                ActionsStack.Stack.RemoveAt(Me.f_StackPosition)
                _layerAddedCount += 1
                If (_layerAddedCount = 1) Then
                    ' Layers kept for redoing undone AddLayerActions are discarded, since the redo
                    ' tail those actions belonged to was just cut from the stack.
                    If (StackLayers.Count <> 0) Then
                        StackLayers.Clear()
                    End If
                    ' AddLayerAction holds no layer. Undo removes whichever layer is selected at
                    ' that time, and Redo puts back the last layer kept in StackLayers.
                    ActionsStack.Stack.Add(New AddLayerAction)
                    _layerAddedCount = 0
                    LayerAdded = False
                End If
            End If
            ' Recomputed after the swap; the length is unchanged, so the cursor still points at
            ' the top entry.
            Me.f_StackPosition = ActionsStack.StackLength - 1
        End Sub

        ''' <summary>
        ''' True when the cursor sits on an action of a non-empty stack. With length 3, cursor 0 can
        ''' undo one step and cursor -1 cannot undo.
        ''' </summary>
        Public ReadOnly Property CanUndo() As Boolean
            Get
                Return ((Me.ActionsStackLength > 0) And (Me.f_StackPosition > -1) And (Me.f_StackPosition <= Me.ActionsStackLength)) AndAlso Not (Me.f_StackPosition < 0)
            End Get
        End Property

        ''' <summary>
        ''' True when at least one undone action lies above the cursor. With length 3, cursor 0 or 1
        ''' can redo and cursor 2 cannot, while cursor -1 can redo all three.
        ''' </summary>
        Public ReadOnly Property CanRedo() As Boolean
            Get
                Return ((Me.ActionsStackLength > 0) And (Me.f_StackPosition <= Me.ActionsStackLength)) AndAlso (Me.f_StackPosition < (Me.ActionsStackLength - 1))
            End Get
        End Property

#Region "Public State and Properties"

        Private f_DocumentName As String = String.Empty
        Public Overridable Property DocumentName() As String Implements IEditorDocument.DocumentName
            Get
                Return f_DocumentName
            End Get
            Set(ByVal value As String)
                f_DocumentName = value
            End Set
        End Property

        ''' <summary>
        ''' New documents start as NewWindow and SaveDocument sets Saved. Only HasChanges makes
        ''' Close ask before closing.
        ''' </summary>
        Dim f_DocumentStatus As DocumentGenerals.DocumentStatus = DocumentGenerals.DocumentStatus.NewWindow
        Public Overridable Property DocumentStatus() As DocumentGenerals.DocumentStatus Implements IEditorDocument.DocumentStatus
            Get
                Return f_DocumentStatus
            End Get
            Set(ByVal value As DocumentGenerals.DocumentStatus)
                f_DocumentStatus = value
            End Set
        End Property

        ''' <summary>
        ''' The base has no draw field or canvas: DrawFieldPanel and DrawCanvas return Nothing and
        ''' the DrawCanvas setter keeps nothing. Graphic places its shapes on DrawFieldPanel.
        ''' </summary>
        Public Overridable ReadOnly Property DrawFieldPanel() As System.Windows.Controls.Panel Implements IEditorWindow.DrawFieldPanel
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Property DrawCanvas() As DrawingCanvas Implements IEditorWindow.DrawCanvas
            Get
                Return Nothing
            End Get
            Set(ByVal value As DrawingCanvas)

            End Set
        End Property

#End Region

        ''' <summary>
        ''' Window view content
        ''' </summary>
        Public Overridable ReadOnly Property View() As System.Windows.UIElement Implements IEditorWindow.View
            Get
                Return Nothing
            End Get
        End Property

        Private f_LayerVM As LayersViewModel
        Public Overridable Property LayersVM() As LayersViewModel Implements IEditorWindow.LayersVM
            Get
                Return f_LayerVM
            End Get
            Set(ByVal value As LayersViewModel)
                f_LayerVM = value
            End Set
        End Property

        ''' <summary>
        ''' Snapshots filled by StoreRestoreStyle for subclasses that bring back a window's size,
        ''' minimum size and position.
        ''' </summary>
        Protected restoreSize As SizeRef
        Protected restoreMinSize As SizeRef
        Protected restorePosition As PointRef

        ''' <summary>
        ''' One Graphic per window, bound to this window at construction and handed out by
        ''' GetGraphic.
        ''' </summary>
        Protected f_Graphic As New Graphic(Me)
        Protected _layersPosition As Integer
        ''' <summary>
        ''' Layer view models removed by undoing AddLayerActions, in removal order. Redo takes the
        ''' last one back, and a push made while LayerAdded is set clears the list.
        ''' </summary>
        Protected _stackLayers As List(Of SELBETIX.Core.ViewModels.LayerViewModel)
        Protected _layerAdded As Boolean
        ''' <summary>
        ''' Counts actions dropped while LayerAdded is set; it is reset to 0 after the first.
        ''' </summary>
        Protected _layerAddedCount As Integer
        ''' <summary>
        ''' Created on first read, so the getter returns Nothing only if Nothing was assigned.
        ''' </summary>
        Public Property StackLayers() As List(Of SELBETIX.Core.ViewModels.LayerViewModel)
            Get
                If _stackLayers Is Nothing Then
                    _stackLayers = New List(Of SELBETIX.Core.ViewModels.LayerViewModel)
                End If
                Return _stackLayers
            End Get
            Set(ByVal value As List(Of SELBETIX.Core.ViewModels.LayerViewModel))
                _stackLayers = value
            End Set
        End Property
        Public Property LayerAdded() As Boolean Implements IEditorWindow.LayerAdded
            Get
                Return _layerAdded
            End Get
            Set(ByVal value As Boolean)
                _layerAdded = value
            End Set
        End Property
        ''' <summary>
        ''' The base returns Nothing, because a plain Object does not implement IEditorLayer and
        ''' TryCast yields Nothing. The other AddLayer overload and the watermark and layer methods
        ''' below do nothing in the base.
        ''' </summary>
        Public Overridable Function AddLayer() As IEditorLayer Implements IEditorWindow.AddLayer
            Return TryCast(New Object, IEditorLayer)
        End Function

        Public Overridable Sub AddLayer(ByVal layer As IEditorLayer) Implements IEditorWindow.AddLayer

        End Sub

        Public Overridable Sub AddWaterMark() Implements IEditorWindow.AddWaterMark

        End Sub
        Public Overridable Sub DeleteWaterMark() Implements IEditorWindow.DeleteWaterMark

        End Sub
        Public Overridable Sub DeleteLayer(ByVal layer As IEditorLayer) Implements IEditorWindow.DeleteLayer

        End Sub

        Public Function Redo() As Integer
            Return Redo(1)
        End Function

        ''' <summary>
        ''' Redoes up to count undone actions. The cursor moves up one for each action whose Redo
        ''' returns DoneSuccess, and the method returns the number of steps planned.
        ''' </summary>
        Public Function Redo(ByVal count As Integer) As Integer Implements IEditorWindow.Redo

            Dim _minCount As Integer
            If Me.CanRedo = False Then
                Return 0
            End If
            ' Steps available above the cursor, capped at count: length 5, cursor 1 and count 10
            ' give min(3, 10) = 3.
            _minCount = Math.Min(Me.ActionsStackLength - 1 - Me.f_StackPosition, count)
            Dim i As Integer
            ' Locking the stack object serializes this loop with Undo and with any other code that
            ' locks the same stack.
            SyncLock Me.ActionsStack
                For i = 0 To _minCount - 1
                    ' An exception from a step is swallowed; the cursor stays where it was and the
                    ' loop goes on.
                    Try
                        ' An AddLayerAction step returns right after itself with the planned
                        ' count, so a batch redo stops at the first layer addition.
                        If (ActionsStack.Stack(f_StackPosition + 1).Name = "AddLayerAction") Then
                            Dim _layerIndex As Integer = LayersVM.LayersCollection.IndexOf(LayersVM.SelectedLayer)
                            If StackLayers IsNot Nothing AndAlso StackLayers.Count > 0 Then
                                ' Layers come back last in, first out: the most recently undone
                                ' layer is re-added through LayersVM.
                                Dim _removedLayerIndex As Integer = _stackLayers.Count - 1
                                LayersVM.AddLayer(StackLayers(_removedLayerIndex).EditorLayer)
                                StackLayers.RemoveAt(_removedLayerIndex)
                                ' Putting a layer back is no new layer step, so the flag that
                                ' AddLayer set must not group the next pushed action.
                                LayerAdded = False
                            End If
                            ' The cursor moves even when StackLayers is empty and no layer is
                            ' restored.
                            Me.f_StackPosition += 1
                            Return _minCount
                        Else
                            ' If the action does not report DoneSuccess the cursor stays, so the
                            ' next iteration tries the same action again.
                            If (Me.ActionsStack.Stack(f_StackPosition + 1).Redo() = ActionGenerals.ExecuteStatus.DoneSuccess) Then
                                Me.f_StackPosition += 1
                            End If
                        End If


                    Catch
                    End Try
                Next
            End SyncLock

            ' The planned count is returned whether or not each step succeeded.
            Return _minCount
        End Function

        Public Function Undo() As Integer
            Return Undo(1)
        End Function

        ''' <summary>
        ''' Undoes up to count applied actions from the cursor downwards. The cursor moves down for
        ''' each action whose Undo returns DoneSuccess, and the method returns the number of steps
        ''' planned.
        ''' </summary>
        Public Function Undo(ByVal count As Integer) As Integer Implements IEditorWindow.Undo
            Dim _minCount As Integer
            If Me.CanUndo = False Then
                Return 0
            End If
            ' At most f_StackPosition + 1 steps exist: cursor 2 and count 5 give min(3, 5) = 3.
            _minCount = Math.Min(Me.f_StackPosition + 1, count)
            Dim i As Integer
            SyncLock Me.ActionsStack
                For i = 0 To _minCount - 1
                    Try
                        ' As in Redo, an AddLayerAction step returns right after itself.
                        If (ActionsStack.Stack(f_StackPosition).Name = "AddLayerAction") Then
                            Dim _layerIndex As Integer = LayersVM.LayersCollection.IndexOf(LayersVM.SelectedLayer)
                            ' The layer at index 0 is never removed, and neither is a selected
                            ' layer missing from the collection (index -1). The cursor still moves
                            ' down in both cases.
                            If _layerIndex > 0 Then
                                ' The view model is kept in StackLayers before deletion, so Redo
                                ' can add its editor layer back.
                                StackLayers.Add(LayersVM.SelectedLayer)
                                LayersVM.SelectedEditorWindow.DeleteLayer(LayersVM.SelectedLayer.EditorLayer)
                                LayersVM.DeleteLayer(LayersVM.SelectedLayer)
                                ' Selection moves to the layer that preceded the removed one:
                                ' removing index 2 selects the layer now at index 1.
                                LayersVM.SelectedLayer = LayersVM.LayersCollection(_layerIndex - 1)
                            End If

                            Me.f_StackPosition -= 1
                            Return _minCount
                        Else
                            ' A failed Undo leaves the cursor in place, so the next iteration
                            ' retries the same action.
                            If (Me.ActionsStack.Stack(f_StackPosition).Undo() = ActionGenerals.ExecuteStatus.DoneSuccess) Then
                                Me.f_StackPosition -= 1
                            End If
                        End If

                    Catch
                    End Try
                Next
            End SyncLock
            Return _minCount

        End Function

        ''' <summary>
        ''' Closes at once unless DocumentStatus is HasChanges, in which case the user must confirm
        ''' with OK. The window is taken out of its parent when the parent is a Panel, such as the
        ''' Canvas the side windows live in.
        ''' </summary>
        Public Overridable Sub Close() Implements IEditorWindow.Close
            ' OrElse skips the prompt for any status other than HasChanges. With HasChanges, the
            ' window closes only if CloseModulWindow returns True.
            If (Me.DocumentStatus <> DocumentGenerals.DocumentStatus.HasChanges) OrElse _
                (Me.DocumentStatus = DocumentGenerals.DocumentStatus.HasChanges And CloseModulWindow()) Then

                Me.Finalize()
                ' A window whose parent is not a Panel is left where it is.
                If (TypeOf Me.Parent Is System.Windows.Controls.Panel) Then
                    CType(Me.Parent, System.Windows.Controls.Panel).Children.Remove(Me)
                End If

            End If
        End Sub

        ''' <summary>
        ''' Shows the localized close question with OK and Cancel buttons and returns True only for
        ''' OK. A missing resource raises EmptyResorceException, so Close then throws before
        ''' closing.
        ''' </summary>
        Private Function CloseModulWindow() As Boolean
            Dim _messageValue As Object = MessageHelper.GetLocalizationValue("Messages.CloseWindowMessage")
            If (_messageValue Is Nothing) Then
                Throw New EmptyResorceException()
            End If
            Return MessageHelper.ShowQuestionOKCancelMessage(_messageValue.ToString()) = System.Windows.MessageBoxResult.OK
        End Function

        ''' <summary>
        ''' Saving first sets DocumentStatus to Saved, so the Close that follows skips the question.
        ''' </summary>
        Public Overridable Sub Close(ByVal isSaveDocument As Boolean)
            If (isSaveDocument) Then
                SaveDocument(DocumentName)
            End If
            Close()
        End Sub

        ''' <summary>
        ''' In the base this only marks the document Saved; the name argument is not used and
        ''' nothing is written.
        ''' </summary>
        Public Sub SaveDocument(ByVal documentName As String) Implements IEditorDocument.SaveDocument
            DocumentStatus = DocumentGenerals.DocumentStatus.Saved
        End Sub

        ''' <summary>
        ''' Each state change first records the current state as the previous one, so calling
        ''' Maximize twice leaves both current and previous as Maximized.
        ''' </summary>
        Public Overridable Sub Maximize() Implements IEditorWindow.Maximize
            f_WindowPreviousState = f_WindowState
            f_WindowState = WindowGenerals.WindowStates.Maximized
        End Sub

        Public Overridable Sub Minimize() Implements IEditorWindow.Minimize
            f_WindowPreviousState = f_WindowState
            f_WindowState = WindowGenerals.WindowStates.Minimized
        End Sub

        Public Overridable Sub Restore() Implements IEditorWindow.Restore
            f_WindowPreviousState = f_WindowState
            f_WindowState = WindowGenerals.WindowStates.Normal
        End Sub

        ''' <summary>
        ''' WindowSize and WindowPosition return new objects, so the snapshot does not follow later
        ''' size or position changes.
        ''' </summary>
        Public Overridable Sub StoreRestoreStyle() Implements IEditorWindow.StoreRestoreStyle
            restoreSize = WindowSize
            restorePosition = WindowPosition
            restoreMinSize = New SizeRef(MinWindowWidth, MinWindowHeight)
        End Sub

        ' bring window to front, refresh content, etc.
        Public Overridable Sub Redraw() Implements IEditorWindow.Redraw

        End Sub

        ' tool start draw method call it
        Public Function GetGraphic() As Graphic Implements IEditorWindow.GetGraphic
            Return f_Graphic
        End Function

        ' when tool ends draw method, call this for write action to stack. 
        Public Overridable Sub AddTopAction(ByVal action As IAction) Implements IEditorWindow.AddTopAction
            ' The push goes through the ActionsStack getter, which creates and subscribes a stack
            ' if there is none.
            ActionsStack.AddAction(action)
        End Sub


        ''' <summary>
        ''' Sacale draw canvas
        ''' </summary>
        ''' <param name="scaleValue">New zoom value</param>
        Public Overridable Sub ScaleDrawField(ByVal scaleValue As Double) Implements IEditorWindow.ScaleDrawField
            ' Values outside MinScaleValue..MaxScaleValue are ignored silently. View must be
            ' overridden to return the element that holds every layer, because the base returns
            ' Nothing; its layout grows with the scale, so the side window scrolls over it.
            If scaleValue <= Me.MaxScaleValue And scaleValue >= Me.MinScaleValue Then
                f_ScaleValue = scaleValue
                ' Both axes get the same factor: at 2, a 400 by 300 view lays out as 800 by 600.
                CType(View, System.Windows.FrameworkElement).LayoutTransform = New System.Windows.Media.ScaleTransform(f_ScaleValue, f_ScaleValue)
            End If
        End Sub

        Public Event FocusWindowChanged As EventHandler(Of FocusWindowChangedEventArgs)


        ''' <summary>
        ''' Raises FocusWindowChanged only when args are given; with Nothing the call does nothing.
        ''' </summary>
        Public Sub OnFocusWindowChanged(ByVal sender As Object, ByVal e As FocusWindowChangedEventArgs)

            If (e IsNot Nothing) Then
                RaiseEvent FocusWindowChanged(sender, e)
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Carries the active state of the window whose focus changed; the parameterless constructor
    ''' leaves it False.
    ''' </summary>
    Public Class FocusWindowChangedEventArgs
        Inherits EventArgs

        Private f_IsActive As Boolean = False

        Public Sub New()
        End Sub

        Public Sub New(ByVal isActive As Boolean)
            f_IsActive = isActive
        End Sub

        Public Property IsActive() As Boolean
            Get
                Return f_IsActive
            End Get
            Set(ByVal value As Boolean)
                f_IsActive = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A concrete subclass that adds nothing, so a window with all base defaults can be created.
    ''' IModelSettingsPanel takes it as its window type.
    ''' </summary>
    Public Class EditorWindowUIControl
        Inherits EditorWindowBase

    End Class

    ''' <summary>
    ''' Class witch generate the one graphic primitive 
    ''' For dynamic drawing
    ''' </summary>
    Public Class Graphic

        Private f_editorWindow As IEditorWindow

        ''' <summary>
        ''' Private, so every Graphic is built with a window whose DrawFieldPanel receives its
        ''' shapes.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Sub New(ByVal editorWindow As IEditorWindow)
            f_editorWindow = editorWindow
        End Sub

        ''' <summary>
        ''' Positions the rectangle through Canvas.Left and Canvas.Top, sizes it and adds it to the
        ''' panel. A WPF element can have only one parent, so a shape is drawn once and then changed
        ''' with the resize and move methods.
        ''' </summary>
        Public Sub DrawRectangle(ByRef left As Double, ByRef top As Double, _
                   ByRef width As Double, ByRef height As Double, ByRef rect As Shapes.RectangleShape)

            System.Windows.Controls.Canvas.SetLeft(rect.Rectangle, left)
            System.Windows.Controls.Canvas.SetTop(rect.Rectangle, top)
            rect.Rectangle.Width = width
            rect.Rectangle.Height = height
            f_editorWindow.DrawFieldPanel.Children.Add(rect.Rectangle)
        End Sub

        ''' <summary>
        ''' Resizes only a rectangle already on the panel and otherwise does nothing. MoveRectangle
        ''' has no such check.
        ''' </summary>
        Public Sub ResizeRectangle(ByRef width As Double, ByRef height As Double, ByRef rect As Shapes.RectangleShape)
            If (f_editorWindow.DrawFieldPanel.Children.Contains(rect.Rectangle)) Then
                rect.Rectangle.Width = width
                rect.Rectangle.Height = height
            End If
        End Sub

        Public Sub MoveRectangle(ByRef left As Double, ByRef top As Double, ByRef rect As Shapes.RectangleShape)
            System.Windows.Controls.Canvas.SetLeft(rect.Rectangle, left)
            System.Windows.Controls.Canvas.SetTop(rect.Rectangle, top)
        End Sub

        Public Sub DrawEllipse(ByRef left As Double, ByRef top As Double, _
                               ByRef width As Double, ByRef height As Double, ByRef elps As Shapes.EllipseShape)
            System.Windows.Controls.Canvas.SetLeft(elps.Ellipse, left)
            System.Windows.Controls.Canvas.SetTop(elps.Ellipse, top)
            elps.Ellipse.Width = width
            elps.Ellipse.Height = height
            f_editorWindow.DrawFieldPanel.Children.Add(elps.Ellipse)
        End Sub

        ''' <summary>
        ''' Same pattern as the rectangle methods: resizing requires the ellipse to be on the panel,
        ''' moving does not.
        ''' </summary>
        Public Sub ResizeEllipse(ByRef width As Double, ByRef height As Double, ByRef elps As Shapes.EllipseShape)
            If (f_editorWindow.DrawFieldPanel.Children.Contains(elps.Ellipse)) Then
                elps.Ellipse.Width = width
                elps.Ellipse.Height = height
            End If
        End Sub

        Public Sub MoveEllipse(ByRef left As Double, ByRef top As Double, ByRef elps As Shapes.EllipseShape)
            System.Windows.Controls.Canvas.SetLeft(elps.Ellipse, left)
            System.Windows.Controls.Canvas.SetTop(elps.Ellipse, top)
        End Sub

        ''' <summary>
        ''' Copies stroke, stroke thickness, fill and stretch from the model shape onto the WPF
        ''' element, leaving position and size to the draw methods.
        ''' </summary>
        Public Overridable Sub InitializeShape(ByVal shapeObj As Shapes.Shape, ByVal shapeElement As System.Windows.Shapes.Shape)
            shapeElement.Stroke = shapeObj.Stroke
            shapeElement.StrokeThickness = shapeObj.StrokeThickness
            shapeElement.Fill = shapeObj.Fill
            shapeElement.Stretch = shapeObj.Stretch
        End Sub

        ''' <summary>
        ''' Lines are placed by their endpoint coordinates rather than by Canvas.Left and
        ''' Canvas.Top.
        ''' </summary>
        Public Sub DrawLine(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef line As Shapes.LineShape)
            line.Line.X1 = X1
            line.Line.Y1 = Y1
            line.Line.X2 = X2
            line.Line.Y2 = Y2
            f_editorWindow.DrawFieldPanel.Children.Add(line.Line)
        End Sub

        ''' <summary>
        ''' Moves only the second endpoint; the first stays where DrawLine put it.
        ''' </summary>
        Public Sub ResizeLine(ByRef X2 As Double, ByRef Y2 As Double, ByRef line As Shapes.LineShape)
            If (f_editorWindow.DrawFieldPanel.Children.Contains(line.Line)) Then
                line.Line.X2 = X2
                line.Line.Y2 = Y2
            End If
        End Sub

        ''' <summary>
        ''' Shifts both endpoints by the given offsets rather than to a position: (10,10)-(30,20)
        ''' moved by 5 and -2 becomes (15,8)-(35,18).
        ''' </summary>
        Public Sub MoveLine(ByRef Xmove As Double, ByRef Ymove As Double, ByRef line As Shapes.LineShape)
            line.Line.X1 += Xmove
            line.Line.Y1 += Ymove
            line.Line.X2 += Xmove
            line.Line.Y2 += Ymove
        End Sub
    End Class

End Namespace

''' <summary>
''' EditorWindowBase moves its cursor only when Undo or Redo returns DoneSuccess. It checks whether
''' Name is AddLayerAction so it can handle layer steps itself.
''' </summary>
Public Interface IAction
    ReadOnly Property Id() As Guid
    ReadOnly Property Name() As String
    ReadOnly Property IsStackAction() As Boolean
    ReadOnly Property IsCanExecuteAction() As Boolean
    Function Redo() As ActionGenerals.ExecuteStatus
    Function Undo() As ActionGenerals.ExecuteStatus
    Event BeforeExecute As EventHandler
    Function ExecuteAction() As ActionGenerals.ExecuteStatus
    Event AfterExecute As EventHandler
End Interface

Public Interface IModelGenerator
    ReadOnly Property ModelName() As String
    ReadOnly Property ModelType() As ModelTypes
    ReadOnly Property ModelTitle() As String
    Function GetModelState() As Model
    Function GetModelSides() As List(Of ModelSide)

End Interface

Public Interface IModelSettingsPanel
    Property ModelInfoList() As List(Of ModelSide)
    Property WindowsContainer() As System.Windows.Controls.Canvas
    ReadOnly Property TemplateList() As System.Windows.Controls.UIElementCollection
    Sub InitializePanel(ByVal modelInfoList As List(Of ModelSide), ByVal window As System.Windows.Controls.Canvas)
    Sub InitializePanel()
    Function UpdateModelSettings(ByVal window As Windows.EditorWindowUIControl) As Object
    ReadOnly Property UpdateModelSettingActionParameter() As Actions.ActionState(Of Actions.ActionStates.ModelSidesSettings)
    ReadOnly Property PreviewModelSettingActionParameter() As Actions.ActionState(Of Actions.ActionStates.ModelSidesSettings)
End Interface

''' <summary>
''' Book1Front to Book4Front are aliases with the same values as Book1Font to Book4Font.
''' </summary>
Public Enum SideTypes
    No
    Front
    Back
    Spine
    Top
    BoxSide
    BoxBack
    BoxTop
    Book1Spine
    Book1Font
    Book2Spine
    Book2Font
    Book3Spine
    Book3Font
    Book4Spine
    Book4Font
    Torus
    ParepBack
    HardCover
    Book1Front = Book1Font
    Book2Front = Book2Font
    Book3Front = Book3Font
    Book4Front = Book4Font
End Enum

'''' <summary>
'''' No - empty type
'''' TwoSidedBox
'''' ThreeSidedBox
'''' BookCover
'''' ElectronicMagazine
'''' CDCover
'''' CD
'''' MemberCard
'''' SpecialReport
'''' DVDCase
'''' DVDdiscAndCase
'''' PaperSpecialReport
'''' ThinBook
'''' WideBox
'''' BooksInBox
'''' CombineModels
'''' </summary>
Public Enum ModelTypes
    No
    TwoSidedBox
    ThreeSidedBox
    BookCover
    ElectronicMagazine
    CDCover
    CD
    MemberCard
    SpecialReport
    DVDCase
    DVDdiscAndCase
    PaperSpecialReport
    ThinBook
    WideBox
    BooksInBox
    CombineModels
    ''' <summary>
    ''' The names from here on are aliases, e.g. Book equals BookCover and Box equals TwoSidedBox,
    ''' so they compare equal.
    ''' </summary>
    Book = BookCover
    Magazine = ElectronicMagazine
    Report = SpecialReport
    CdAndDvdCase = DVDdiscAndCase
    Box = TwoSidedBox
    BubbleWrap = ThreeSidedBox
    Carton1 = BooksInBox
End Enum

''' <summary>
''' Values are explicit, so None is 5 even though it is declared between Middle and Right.
''' </summary>
Public Enum MouseButtons
    Left = 0
    Middle = 1
    None = 5
    Right = 2
    XButton1 = 3
    XButton2 = 4
End Enum

''' <summary>
''' Description : only for pass by ref
''' </summary>
Public Class PointRef
    ''' <summary>
    ''' Point is a value type, so keeping it in this class lets one PointRef be shared and changed
    ''' by reference.
    ''' </summary>
    Public point As System.Windows.Point
    Public Sub New()
    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double)
        point = New System.Windows.Point(x, y)
    End Sub
End Class

Public Delegate Sub RawMouseEventHandler(ByVal sender As Object, ByVal args As RawMouseEventArgs)

Public Delegate Sub RawKeyEventHandler(ByVal sender As Object, ByVal args As RawKeyEventArgs)

Namespace Actions

    Public Interface IActionState
        Function Copy() As IActionState
    End Interface

End Namespace

Namespace Shapes

    Public Interface IShape
        ''' <summary>
        ''' The window is passed ByRef, so an implementation may replace the caller's variable.
        ''' </summary>
        Sub Draw(ByRef window As SELBETIX.Core.Windows.IEditorWindow)
        Sub Refresh(ByRef window As SELBETIX.Core.Windows.IEditorWindow)
        ReadOnly Property ShapeType() As ShapeGenerals.ShapePaintingType
    End Interface

End Namespace

Namespace Windows

    ''' <summary>
    ''' EditorWindowBase implements this contract. Graphic uses only DrawFieldPanel from it.
    ''' </summary>
    Public Interface IEditorWindow

        ReadOnly Property Id() As Guid
        Property IndexId() As IntegerRef
        Property WindowName() As String
        Property WindowTitle() As String
        Property ActionsStack() As Actions.ActionStack
        Property WindowState() As WindowGenerals.WindowStates
        Property WindowPreviousState() As WindowGenerals.WindowStates

        Property IsChanged() As Boolean

        Function Undo(ByVal count As Integer) As Integer
        Function Redo(ByVal count As Integer) As Integer

        Sub Close()
        Sub Minimize()
        Sub Restore()
        Sub Maximize()
        Sub StoreRestoreStyle()
        Sub AddTopAction(ByVal action As IAction)
        Sub Redraw()
        Sub ActivateWindow(ByVal isActivate As Boolean)

        Property WindowWidth() As Double
        Property WindowHeight() As Double

        Property MinWindowWidth() As Double
        Property MinWindowHeight() As Double
        Property MaxWindowWidth() As Double
        Property MaxWindowHeight() As Double

        Property IsActive() As Boolean
        ReadOnly Property ScaleValue() As Double
        Sub ScaleDrawField(ByVal scaleValue As Double)
        Property LayerAdded() As Boolean

        ReadOnly Property DrawFieldPanel() As System.Windows.Controls.Panel
        Property DrawCanvas() As DrawToolsLib.DrawingCanvas

        ReadOnly Property View() As System.Windows.UIElement
        Property LayersVM() As ViewModels.LayersViewModel

        Function AddLayer() As IEditorLayer
        Sub AddLayer(ByVal layer As IEditorLayer)

        Sub AddWaterMark()
        Sub DeleteWaterMark()
        Sub DeleteLayer(ByVal layer As IEditorLayer)

        ' Draw methods
        Function GetGraphic() As Graphic

    End Interface

    Public Interface IEditorLayer
        ReadOnly Property DrawCanvas() As DrawToolsLib.DrawingCanvas
    End Interface

    Public Interface IEditorDocument
        ' Document methods and properties
        Property DocumentName() As String
        Property DocumentStatus() As DocumentGenerals.DocumentStatus
        Sub SaveDocument(ByVal documentName As String)
    End Interface

End Namespace
