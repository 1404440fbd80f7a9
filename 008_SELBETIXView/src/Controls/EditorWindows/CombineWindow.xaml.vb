' Hosts a drawing canvas where flattened model images are stacked, moved, resized, rotated,
' flipped and faded, and keeps the shared model list in GlobalDrawingState.CombineModelSettings in
' step with the canvas graphics. Keys, context menu items and shared events all reach ApplyAction
' as integer codes, and each edit records an action in a CombineCommandManager. ExectueUndo and
' ExectueRedo first replay the canvas side of an action by reselecting the models it recorded,
' then call the action's own Undo or Redo for the model side. List position p matches canvas index
' Count-1-p, and selected models are paired with selected graphics by their order in each
' selection.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports DrawToolsLib
Imports SELBETIX.Core
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Shapes
Imports DrawToolsLib.VectorImage
Imports SELBETIX.Core.Windows
Imports SELBETIX.View.Controls.ToolWindows
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.Actions

Namespace Controls.EditorWindows
    Partial Public Class CombineWindow
        Inherits EditorWindowUIControl

        ''' <summary>
        ''' The ApplyAction codes that the main window's buttons send.
        ''' </summary>
        Public Enum WorkMode As Integer
            ''' <summary>
            ''' ApplyAction names only these four codes; codes 1 to 7, 12 and 13 are plain integers
            ''' sent by keys, menu items and shared events.
            ''' </summary>
            ToFront = 8
            ToBack = 9
            Undo = 10
            Redo = 11
        End Enum

        ''' <summary>
        ''' Opens flattened images and saves the combined result; its Cancel flag lets OpenModel
        ''' tell a dismissed dialog from an unusable file.
        ''' </summary>
        Private _fileManager As FileManager
        ''' <summary>
        ''' Runs window actions by their string name (close, copy, cut, paste, finish drawing,
        ''' select none), with this view or the main window as the parameter.
        ''' </summary>
        Private factory As WindowActionFactoryCommand
        ''' <summary>
        ''' Undo and redo history for this view; it is also the data context of the layer's context
        ''' menu.
        ''' </summary>
        Private _comandManager As CombineCommandManager = New CombineCommandManager()
        ''' <summary>
        ''' Set true by every mouse up, every key down and every successful open; nothing in this
        ''' class sets it back to False.
        ''' </summary>
        Public IsChanged As Boolean = False

        ''' <summary>
        ''' Main view model captured by the first successful OpenModel; it stays Nothing until then,
        ''' so the delete path checks it before turning EnableCombine off.
        ''' </summary>
        Dim dataContex As ViewModels.MainViewModel
        ' Held so that UserControl_Unloaded removes the same handlers that New adds.
        Private selectionHandler As EventHandler = AddressOf ChangeSelectionModel
        Private actionHandler As EventHandler = AddressOf ApplyAction
        ''' <summary>
        ''' The model list is shared global state rather than owned by this view, so it is cleared
        ''' here so that the new view and the list both start empty.
        ''' </summary>
        Sub New()
            InitializeComponent()
            GlobalDrawingState.CombineModelSettings.ModelsList.Clear()
            _fileManager = New FileManager()
            'Combine model settings
            Me.defaultLayer.DrawCanvas.DisableSelectItems = True
            ' The canvas is fixed at 600 by 550 and uses the Move tool, so drags move or resize
            ' existing graphics rather than draw new ones.
            Me.defaultLayer.DrawCanvas.Height = 550
            Me.defaultLayer.DrawCanvas.Width = 600
            Me.defaultLayer.DrawCanvas.Tool = ToolType.Move
            ' Transparent background; GetBackground returns the same color and
            ' EditorWindowParameter passes this brush on.
            Me.defaultLayer.DrawCanvas.Background = New SolidColorBrush(System.Windows.Media.Colors.Transparent)
            factory = New WindowActionFactoryCommand()
            ' The shared events let other windows drive this view: a selection change, a list
            ' change, and an action code for ApplyAction.
            AddHandler GlobalDrawingState.ChangeCombineSelectedModel, selectionHandler
            AddHandler GlobalDrawingState.ChangeCombineModelList, AddressOf ChangeModelList
            AddHandler GlobalDrawingState.ApplyCombineModelAction, actionHandler
            ' Binds the context menu to the command manager.
            Me.defaultLayer.ContextMenu.DataContext = _comandManager
            ' After a drag, MouseUp compares each selected model with its graphic and records a
            ' move or a resize.
            AddHandler DrawCanvas.MouseUp, AddressOf MouseUp
            ' Makes this view reachable through GlobalDrawingState; the last view constructed is
            ' the one stored.
            GlobalDrawingState.cwInstance = Me

        End Sub

        ''' <summary>
        ''' A closed view stops answering the shared combine events, so only the open view acts on
        ''' the shared model list.
        ''' </summary>
        Private Sub UserControl_Unloaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
            RemoveHandler GlobalDrawingState.ChangeCombineSelectedModel, selectionHandler
            RemoveHandler GlobalDrawingState.ChangeCombineModelList, AddressOf ChangeModelList
            RemoveHandler GlobalDrawingState.ApplyCombineModelAction, actionHandler
        End Sub

        ''' <summary>
        ''' Closing goes through the action factory with this view as the parameter, not through the
        ''' control itself.
        ''' </summary>
        Private Sub cbClose_ButtonClick(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            factory.Execute(New CommandParameterObject("CloseEditorWindowAction", Me))
        End Sub

        ''' <summary>
        ''' Reconciles the stored model data with the canvas after the mouse is released. The j-th
        ''' selected model is paired with the j-th selected graphic. A pure move records a
        ''' CombineMoveAction, and a size change records a CombineResizeAction. Each action holds
        ''' one model, so a drag of several models records several steps. An exception stops the
        ''' pass at the model being handled and is swallowed.
        ''' </summary>
        Public Sub MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)


            ' Marks the view changed on every release, including a click that moved nothing.
            IsChanged = True

            ' Selected models in list order, which is the order the pairing with the canvas
            ' selection relies on.
            Dim List As List(Of CombineModelInstance) = GlobalDrawingState.CombineModelSettings.ModelsList.Where(Function(k) k.IsSelected = True).Select(Function(k) k).ToList()

            Dim j As Integer = 0
            Try
                For Each i As CombineModelInstance In List
                    Dim graph As GraphicsImage = TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(j), GraphicsImage)
                    ' An action is recorded for each model whose stored position differs from its
                    ' graphic while its size does not (a resize from a top or left handle shifts the
                    ' position too, and its resize step alone puts both back), and each action
                    ' carries that model alone. Delta is old minus new: stored (10,20) with the
                    ' graphic now at (40,25) gives (-30,-5), which undo applies with Move and redo
                    ' applies negated.
                    If i.ModelPosition <> CType(graph, GraphicsRectangleBase).Position AndAlso i.ModelSize = New Point(CType(graph, GraphicsRectangleBase).Rectangle.Width, CType(graph, GraphicsRectangleBase).Rectangle.Height) Then
                        Dim old As Point = CType(graph, GraphicsRectangleBase).Position
                        _comandManager.AddAction(New CombineMoveAction(New List(Of CombineModelInstance)(New CombineModelInstance() {i}), New Point(i.ModelPosition.X - old.X, i.ModelPosition.Y - old.Y)))
                        i.ModelPosition = old

                    End If

                    ' The delta is stored size minus new size, and its signs then depend on the
                    ' dragged handle. With a stored size of (100,80) and a graphic now 120 by 90,
                    ' the delta is (-20,-10). Handle 1 flips both signs to (20,10), handle 2 flips
                    ' only Y to (-20,10), handle 8 flips only X to (20,-10), and handle 5 keeps
                    ' (-20,-10).
                    If i.ModelSize <> New Point(CType(graph, GraphicsRectangleBase).Rectangle.Width, CType(graph, GraphicsRectangleBase).Rectangle.Height) Then

                        Dim old As Point = New Point(CType(graph, GraphicsRectangleBase).Rectangle.Width, CType(graph, GraphicsRectangleBase).Rectangle.Height)
                        Dim delta As Point = New Point((i.ModelSize.X - old.X), (i.ModelSize.Y - old.Y))
                        If CType(graph, GraphicsRectangleBase).HandleNumber = 1 Or CType(graph, GraphicsRectangleBase).HandleNumber >= 7 Then
                            delta.X = delta.X * (-1)
                        End If
                        If CType(graph, GraphicsRectangleBase).HandleNumber <= 3 Then
                            delta.Y = delta.Y * (-1)
                        End If
                        ' The action keeps the handle's MoveTo point, the delta and the handle
                        ' number. Undo drags that handle to MoveTo plus delta, and redo drags it
                        ' to MoveTo. With MoveTo at (300,200) and a delta of (20,10), undo drags
                        ' the handle to (320,210).
                        _comandManager.AddAction(New CombineResizeAction(New List(Of CombineModelInstance)(New CombineModelInstance() {i}), CType(graph, GraphicsRectangleBase).MoveTo, delta, CType(graph, GraphicsRectangleBase).HandleNumber))
                        ' The model is brought up to the graphic's new size and position only after
                        ' the delta is taken from the stored size.
                        i.ModelSize = old
                        i.ModelPosition = CType(graph, GraphicsRectangleBase).Position
                    End If
                    ' Advances the graphic index with the model, keeping the pairing by position.
                    j += 1
                Next

            Catch ee As Exception

            End Try


        End Sub


        ''' <summary>
        ''' Asks the file manager for a flattened image, places it at the origin on top of the
        ''' canvas, and inserts its model at the front of the list. It records an add step and
        ''' leaves both the new graphic and the new model as the selection. A bitmap without a
        ''' StreamSource cannot be combined.
        ''' </summary>
        Public Sub OpenModel(data As ViewModels.MainViewModel)

            Dim model As BitmapImage = Me._fileManager.OpenFlattenImage()
            If model.StreamSource IsNot Nothing Then
                IsChanged = True
                ' CInt rounds the bitmap's Width and Height to whole numbers; the same rounded
                ' size is used for the graphic and the stored model size.
                Dim modelWidth As Integer = CInt(model.Width)
                Dim modelHeight As Integer = CInt(model.Height)
                Dim graphic As New GraphicsImage(0, 0, modelWidth, modelHeight, 1, System.Windows.Media.Colors.Transparent, model, 0)
                Me.defaultLayer.DrawCanvas.Add(graphic)
                Me.defaultLayer.DrawCanvas.UnselectAll()
                graphic.IsSelected = True
                dataContex = data
                ' The Index is the list count before the insert. With 2 models already present the
                ' new one gets 2, which is the canvas index Add gives it while the canvas and the
                ' list hold the same number of items.
                Dim newModel As CombineModelInstance = New CombineModelInstance(GlobalDrawingState.CombineModelSettings.CurrentModelName, model, GlobalDrawingState.CombineModelSettings.ModelsList.Count, New Point(modelWidth, modelHeight))
                ' Inserting at 0 while the graphic is appended to the canvas keeps list position p
                ' matched to canvas index Count-1-p.
                GlobalDrawingState.CombineModelSettings.ModelsList.Insert(0, newModel)
                _comandManager.AddAction(New CombineAddAction(New List(Of CombineModelInstance)(New CombineModelInstance() {newModel})))
                GlobalDrawingState.CombineModelSettings.UnselectAll()
                GlobalDrawingState.CombineModelSettings.ModelsList(0).IsSelected = True
                ' Turns the combine features on in the main view model once a model exists.
                data.EnableCombine = True
            Else
                ' The message appears only when the user chose a file that cannot be used, not
                ' when the dialog was dismissed.
                If Not _fileManager.Cancel Then
                    MessageBox.Show("This model can't be used for combining. Please check ""Allow model combination"" on the preview screen to use it in the combine finctionality.")
                End If

            End If
        End Sub

        ''' <summary>
        ''' Mirrors the list selection onto the canvas. It first climbs the visual tree to the
        ''' MainWindow so the opacity slider can show the selected model's opacity. Then it selects
        ''' the graphic for each selected model and copies that graphic's position into the model.
        ''' With several models selected, the slider ends at the opacity of the last one in list
        ''' order.
        ''' </summary>
        Public Sub ChangeSelectionModel()

            Dim control As System.Windows.UIElement = Me
            ' The climb stops at the MainWindow or at the root, where the parent is Nothing; in
            ' that case the slider is left alone.
            While Not (TypeOf control Is MainWindow Or control Is Nothing)
                control = CType(VisualTreeHelper.GetParent(control), System.Windows.UIElement)
            End While

            Me.DrawCanvas.UnselectAll()
            Dim i As Integer = 0
            For Each model As CombineModelInstance In GlobalDrawingState.CombineModelSettings.ModelsList
                If model.IsSelected Then
                    ' Canvas index for list position i: with 3 models, position 0 maps to canvas
                    ' index 2 and position 2 maps to canvas index 0. The position is copied only
                    ' when SelectAtIndex reports a selection.
                    If DrawToolsLib.HelperFunctions.SelectAtIndex(Me.DrawCanvas, GlobalDrawingState.CombineModelSettings.ModelsList.Count - 1 - i) Then
                        ' The selection lists the topmost graphic first, so the one just selected
                        ' (below all selected before it) is the last.
                        model.ModelPosition = (TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas).LastOrDefault(), GraphicsImage)).Position
                        If control IsNot Nothing Then
                            TryCast(control, MainWindow).sldrOpacity.Value = model.OpacityModel

                        End If
                    End If

                End If
                i += 1
            Next
        End Sub

        ''' <summary>
        ''' Deletes the canvas selection when a model is selected. It records no action: the
        ''' delete (code 3) records its own, and a reorder (codes 13 and 12) puts the model back.
        ''' </summary>
        Public Sub ChangeModelList(ByVal sender As Object, ByVal e As EventArgs)
            ' DeleteSelection runs once for each selected model and acts on the canvas selection;
            ' the models themselves stay in the list.
            For Each model As CombineModelInstance In GlobalDrawingState.CombineModelSettings.ModelsList
                If model.IsSelected Then
                    DrawToolsLib.HelperFunctions.DeleteSelection(Me.DrawCanvas)
                End If
            Next


        End Sub

        ''' <summary>
        ''' The list selection is cleared first. The file manager gets this view and its result is
        ''' returned as the success flag.
        ''' </summary>
        Public Function SaveImage() As Boolean
            GlobalDrawingState.CombineModelSettings.UnselectAll()
            Return _fileManager.Save3DImage(Me)
        End Function

        ''' <summary>
        ''' Matches the transparent brush given to the canvas in New.
        ''' </summary>
        Public Function GetBackground() As System.Windows.Media.Color
            Return System.Windows.Media.Colors.Transparent
        End Function

        ''' <summary>
        ''' Shows the quality dialog modally and returns whatever Quality it holds once the dialog
        ''' closes.
        ''' </summary>
        Public Function GetQuality() As Integer
            Dim val As SelectImageQuality = New SelectImageQuality()
            val.ShowDialog()
            Return val.Quality

        End Function


        ''' <summary>
        ''' Marking the press handled stops the right button from reaching the canvas tools.
        ''' </summary>
        Private Sub defaultLayer_PreviewMouseRightButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            e.Handled = True
        End Sub

        Private Sub MenuItem_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)


            ' Each menu item's Tag holds an ApplyAction code, converted with CInt, so the menu
            ' shares one path with the keyboard.
            ApplyAction(CInt((TryCast(sender, MenuItem)).Tag), EventArgs.Empty)
        End Sub

        Public ReadOnly Property CurrentInstance() As CombineWindow
            Get
                ' Passed as the parameter of factory actions.
                Return Me
            End Get
        End Property

        Public ReadOnly Property EditorWindowParameter() As ActionState(Of EditorWindowState)
            Get
                ' A fresh state object is built on each read, carrying this view, its drawing
                ' panel and the canvas background.
                Dim toolbarInfo As ActionState(Of EditorWindowState) = New ActionState(Of EditorWindowState)()
                toolbarInfo.State.EditorWindowControl = CType(Me, IEditorWindow)

                toolbarInfo.State.DrawingPanel = Me.DrawFieldPanel
                toolbarInfo.State.DrawingFieldBackGround = Me.defaultLayer.DrawCanvas.Background
                Return toolbarInfo
            End Get
        End Property

        Public ReadOnly Property ExecuteActionStateParameter() As ActionState(Of ExecuteActionState)
            Get
                Dim toolbarInfo As ActionState(Of ExecuteActionState) = New ActionState(Of ExecuteActionState)()
                ' The execute state is set through its EditorWindowState type to reach
                ' EditorWindowControl, and one move step is requested.
                CType(toolbarInfo.State, EditorWindowState).EditorWindowControl = CType(Me, IEditorWindow)

                toolbarInfo.State.MoveStepsCount = 1
                Return toolbarInfo
            End Get
        End Property

        Public Overrides Property DrawCanvas() As DrawingCanvas
            Get
                ' Always the layer's canvas; the setter ignores what it is given.
                Return Me.defaultLayer.DrawCanvas
            End Get
            Set(ByVal value As DrawingCanvas)
            End Set
        End Property
        ''' <summary>
        ''' Maps keys to ApplyAction codes. Each Ctrl case value is the key And a Boolean: when left
        ''' Ctrl is down the Boolean is True (all bits set), so the value is the key itself.
        ''' Otherwise the value is Key.None, so these cases match only while left Ctrl is held.
        ''' </summary>
        Private Sub UserControl_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

            ' Every key press marks the view changed, including Shift and unmapped keys.
            IsChanged = True
            ' Stays 0 for Escape, Shift and unmapped keys; ApplyAction has no case for 0, so
            ' nothing further happens.
            Dim result As Integer = 0
            Select Case e.[Key]
                Case Key.[Delete]
                    result = 3
                    Exit Select
                Case Key.C And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = 5
                    Exit Select
                Case Key.V And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = 6
                    Exit Select
                Case Key.X And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = 7
                    Exit Select
                Case Key.Z And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = WorkMode.Undo
                    Exit Select
                Case Key.Y And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = WorkMode.Redo
                    Exit Select
                Case Key.Escape
                    Escape_KeyDown()
                    Exit Select
                Case Key.A And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = 1
                    Exit Select
                Case Key.D And e.KeyboardDevice.IsKeyDown(Key.LeftCtrl)
                    result = 2
                    Exit Select
                Case Key.LeftShift
                    ' The canvas gets the Shift state directly; KeyUp clears it when either Shift
                    ' key is released.
                    Me.DrawCanvas.IsShiftKeyDown = True
                    Exit Select
                Case Key.RightShift
                    Me.DrawCanvas.IsShiftKeyDown = True
                    Exit Select
            End Select
            ' The code is always sent, so the Escape and Shift branches also pass through
            ' ApplyAction with 0.
            ApplyAction(result, EventArgs.Empty)
        End Sub

        Private Sub UserControl_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.[Key] = Key.LeftShift Or e.[Key] = Key.RightShift Then
                Me.DrawCanvas.IsShiftKeyDown = False
            End If
        End Sub

        ''' <summary>
        ''' Ends any drawing and clears every selection without recording an undo step.
        ''' </summary>
        Private Sub Escape_KeyDown()
            ' Order: finish any drawing in progress, clear the main window's selection, then clear
            ' the canvas and list selections, as Ctrl+D does.
            factory.Execute(New CommandParameterObject("FinishDravingCanvasAction", Me))
            factory.Execute(New CommandParameterObject("SelectNoneActionName", WindowActionFactoryCommand.MainWindow))
            Me.defaultLayer.DrawCanvas.UnselectAll()
            GlobalDrawingState.CombineModelSettings.UnselectAll()


        End Sub

        ''' <summary>
        ''' Central dispatcher for the action codes. The selected models are captured before
        ''' anything changes, so delete, cut and reorder steps record what was selected. Codes 1 and
        ''' 2 select all or none, 3 deletes the selection, 4 deletes everything, and 5, 6 and 7
        ''' copy, paste and cut. Codes 8 to 11 are named in WorkMode. Code 13 takes a model out for
        ''' a list reorder, and code 12 puts it back.
        ''' </summary>
        Public Sub ApplyAction(ByVal sender As Integer, ByVal e As EventArgs)
            Dim List As List(Of CombineModelInstance) = GlobalDrawingState.CombineModelSettings.ModelsList.Where(Function(k) k.IsSelected = True).Select(Function(k) k).ToList()
            Select Case sender
                Case 5
                    factory.Execute(New CommandParameterObject("CopyAction", CurrentInstance))
                    Exit Select
                Case 7
                    ' Cut records the delete with the captured selection before CutActionName
                    ' removes those models.
                    _comandManager.AddAction(New CombineDeleteAction(List))
                    factory.Execute(New CommandParameterObject("CutActionName", CurrentInstance))
                    Exit Select
                Case 6
                    factory.Execute(New CommandParameterObject("PasteAction", CurrentInstance))
                    Dim addAction As CombineAddAction = New CombineAddAction()
                    ' PasteAction inserts the pasted models at the front of the list, so they are
                    ' its first BufferModel.Count entries. They are recorded from the last of them
                    ' to the first, in rising Index order, as undo of an add expects: pasting 2
                    ' gives list positions 1 and then 0.
                    For i As Integer = 1 To GlobalDrawingState.BufferModel.Count
                        addAction.ModelList.Add(GlobalDrawingState.CombineModelSettings.ModelsList(GlobalDrawingState.BufferModel.Count - i))
                    Next
                    _comandManager.AddAction(addAction)
                    ' Selects the front list model, which is the topmost pasted model, once
                    ' something was pasted.
                    If GlobalDrawingState.BufferModel.Count > 0 Then GlobalDrawingState.CombineModelSettings.ModelsList.First().IsSelected = True

                    Exit Select
                Case 3
                    ' The delete is recorded before DeleteCombineModel removes the selected
                    ' models, so the action still sees them.
                    _comandManager.AddAction(New CombineDeleteAction(List))

                    GlobalDrawingState.DeleteCombineModel()
                    ' When the last model is gone, combine is turned off in the main view model,
                    ' if OpenModel has captured one.
                    If GlobalDrawingState.CombineModelSettings.ModelsList.Count < 1 AndAlso Me.dataContex IsNot Nothing Then
                        Me.dataContex.EnableCombine = False
                    End If

                    Exit Select
                Case 1
                    Me.DrawCanvas.SelectAll()
                    GlobalDrawingState.CombineModelSettings.SelectAll()
                    Exit Select
                Case 2
                    Me.DrawCanvas.UnselectAll()
                    GlobalDrawingState.CombineModelSettings.UnselectAll()
                    Exit Select
                Case 4
                    ' ToList copies the list of model references before DeleteAll clears the list,
                    ' so the step can bring them all back; the canvas is then cleared too.
                    _comandManager.AddAction(New CombineDeleteAction(GlobalDrawingState.CombineModelSettings.ModelsList.ToList()))
                    GlobalDrawingState.CombineModelSettings.DeleteAll()
                    Me.DrawCanvas.DeleteAll()
                    Exit Select

                Case WorkMode.ToFront
                    ' The action records the selection captured above, with its canvas positions,
                    ' before the move.
                    _comandManager.AddAction(New CombineMoveFrontAction(List))
                    MoveFront()
                    Exit Select
                Case WorkMode.ToBack
                    _comandManager.AddAction(New CombineMoveBackAction(List))
                    MoveBack()
                    Exit Select
                Case WorkMode.Undo
                    ' ExecuteUndo hands back the action to reverse; ExectueUndo replays its canvas
                    ' side and then calls its Undo.
                    If _comandManager.CanExecuteUndo Then
                        ExectueUndo(_comandManager.ExecuteUndo())

                    End If

                Case WorkMode.Redo
                    If _comandManager.CanExecuteRedo Then
                        ExectueRedo(_comandManager.ExecuteRedo())
                    End If

                Case 12
                    ' Puts the held model back at its Index and its graphic at the mirrored canvas
                    ' index. With 4 models after the insert and an Index of 1, the graphic goes to
                    ' canvas index 2.
                    GlobalDrawingState.CombineModelSettings.ModelsList.Insert(GlobalDrawingState.CombineModelSettings.PastleModel.Index, GlobalDrawingState.CombineModelSettings.PastleModel)
                    Me.DrawCanvas.Insert(GlobalDrawingState.CombineModelSettings.ModelsList.Count - 1 - GlobalDrawingState.CombineModelSettings.PastleModel.Index, GlobalDrawingState.CombineModelSettings.PastleGraphic)
                    ' The list reorder that ends here is a new step too.
                    _comandManager.ClearRedo()

                Case 13
                    ' Keeps the first selected graphic before the model is removed, so code 12 can
                    ' reinsert the same graphic.
                    GlobalDrawingState.CombineModelSettings.PastleGraphic = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas).FirstOrDefault()
                    GlobalDrawingState.DeleteCombineModel()


            End Select
        End Sub

        ''' <summary>
        ''' Dispatches on the action's Name and restores the canvas for it. command.Undo runs last,
        ''' so each case sees the model state as the action left it.
        ''' </summary>
        Public Sub ExectueUndo(ByVal command As BaseCombineAction)

            Dim mode As String = command.Name
            Dim image As GraphicsImage
            Dim imageHeight As Double
            Dim imageWidth As Double
            Dim i As Integer = 0
            ' Only the models the action recorded are selected and changed.
            GlobalDrawingState.CombineModelSettings.UnselectAll()
            Select Case mode

                Case "AddComand"
                    i = 0
                    ' The canvas positions are read from the list, which still holds the models
                    ' here, and taken rising.
                    For Each item As CombineModelInstance In TryCast(command, CombineAddAction).ModelList.OrderBy(Function(m) GlobalDrawingState.CombineModelSettings.CanvasIndexOf(m))
                        ' Graphics are removed in rising canvas order, so each earlier removal
                        ' shifts the later targets down by one. For canvas positions 2 and 5,
                        ' index 2 is removed and then index 5-1=4.
                        Me.defaultLayer.DrawCanvas.DeleteAtIndex(GlobalDrawingState.CombineModelSettings.CanvasIndexOf(item) - i)
                        i += 1
                    Next

                    Exit Select
                Case "DeleteComand"
                    ' Rising Index, so each graphic goes back where it stood (see CombineDeleteAction).
                    For Each item As CombineModelInstance In TryCast(command, CombineDeleteAction).ModelList.OrderBy(Function(m) m.Index)
                        ' The graphic is rebuilt at the stored position and size (the constructor
                        ' takes its right and bottom edges) and then given the stored scale, angle
                        ' and opacity.
                        imageHeight = item.ModelPosition.Y + item.ModelSize.Y
                        imageWidth = item.ModelPosition.X + item.ModelSize.X

                        image = New GraphicsImage(item.ModelPosition.X, item.ModelPosition.Y, imageWidth, imageHeight, 1, System.Windows.Media.Colors.Transparent, item.ModelImageSource, 0)
                        ' Item.Index is used as the canvas index, so the graphic returns to where
                        ' it stood before the delete.
                        Me.defaultLayer.DrawCanvas.Insert(item.Index, image)
                        image.ScaleX *= item.ModelScale.X
                        image.ScaleY *= item.ModelScale.Y

                        image.RotateAngle = item.ModelAngle
                        image.Opacity = item.OpacityModel
                        image.RefreshDrawing()
                    Next

                    Exit Select
                Case "MoveBackComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveBackAction).ModelList
                        ' The recorded models are marked selected before the selection-based call
                        ' below, which puts them back where they stood before the move.
                        item.IsSelected = True
                    Next
                    ' The recorded canvas positions from before the move are given back by
                    ' RestorePositions.
                    RestorePositions(TryCast(command, CombineMoveBackAction).Positions)
                    Exit Select
                Case "MoveFrontComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveFrontAction).ModelList
                        item.IsSelected = True
                    Next
                    RestorePositions(TryCast(command, CombineMoveFrontAction).Positions)
                    Exit Select
                Case "RotateComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineRotateAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)
                    For Each g As GraphicsBase In selectedGraphics
                        ' The recorded step is taken off the current angle, as Undo does on the model.
                        g.RotateAngle -= (TryCast(command, CombineRotateAction).NewAngle)
                        g.RefreshDrawing()
                    Next
                    Exit Select
                Case "FlipComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineFlipAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)
                    For Each g As GraphicsBase In selectedGraphics
                        ' Undo multiplies by the same flip value again. For a value of -1 on an
                        ' axis, ScaleX goes from 1 to -1 with the flip and back to 1 here.
                        g.ScaleX *= (TryCast(command, CombineFlipAction).FlipValue.X)
                        g.ScaleY *= (TryCast(command, CombineFlipAction).FlipValue.Y)
                        g.RefreshDrawing()
                    Next
                    Exit Select
                Case "OpacityComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineOpacityAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)

                    For Each g As GraphicsBase In selectedGraphics
                        ' Each graphic gets back its own model's prior opacity, paired by position
                        ' as in MouseUp.
                        g.Opacity = TryCast(command, CombineOpacityAction).OldOpacity(selectedGraphics.IndexOf(g))
                        g.RefreshDrawing()
                    Next
                    Exit Select

                Case "MoveComand"

                    For Each item As CombineModelInstance In TryCast(command, CombineMoveAction).ModelList
                        item.IsSelected = True

                    Next

                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)

                    For Each g As GraphicsBase In selectedGraphics
                        ' Moving by Delta (old minus new) puts each selected graphic back where it
                        ' was before the drag.
                        g.Move(TryCast(command, CombineMoveAction).Delta.X, TryCast(command, CombineMoveAction).Delta.Y)
                        g.RefreshDrawing()
                    Next
                    Dim count As Integer = 0
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveAction).ModelList
                        ' Each model takes the restored position of the graphic at the same
                        ' selection position.
                        item.ModelPosition = (TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage)).Position
                        count += 1
                    Next
                    Exit Select

                Case "ResizeComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineResizeAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)

                    For Each g As GraphicsBase In selectedGraphics
                        ' Drags the recorded handle back to MoveTo plus Delta, which restores the
                        ' size and, for top or left handles, the position too.
                        g.MoveHandleTo(New Point(TryCast(command, CombineResizeAction).MoveTo.X + TryCast(command, CombineResizeAction).Delta.X, TryCast(command, CombineResizeAction).MoveTo.Y + TryCast(command, CombineResizeAction).Delta.Y), TryCast(command, CombineResizeAction).HandleNumber)
                        g.RefreshDrawing()
                    Next
                    Dim count As Integer = 0
                    For Each item As CombineModelInstance In TryCast(command, CombineResizeAction).ModelList
                        ' Size and position are both read back from the graphic, because a resize
                        ' from some handles moves the rectangle as well.
                        item.ModelSize = New Point(TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage).Rectangle.Width, TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage).Rectangle.Height)
                        item.ModelPosition = TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage).Position
                        count += 1
                    Next
                    Exit Select

            End Select
            ' The action's own Undo then restores the model-side data.
            command.Undo()
        End Sub

        ''' <summary>
        ''' Mirrors ExectueUndo: it reselects the recorded models, reapplies the change on the
        ''' canvas, and then calls the action's Redo.
        ''' </summary>
        Public Sub ExectueRedo(ByVal command As BaseCombineAction)

            Dim mode As String = command.Name
            Dim image As GraphicsImage
            Dim imageHeight As Double
            Dim imageWidth As Double
            GlobalDrawingState.CombineModelSettings.UnselectAll()
            Select Case mode


                Case "AddComand"
                    ' Rebuilt graphics are appended on top of the canvas with Add, as OpenModel
                    ' does, with the stored scale, angle and opacity applied.
                    For Each item As CombineModelInstance In TryCast(command, CombineAddAction).ModelList
                        imageHeight = item.ModelPosition.Y + item.ModelSize.Y
                        imageWidth = item.ModelPosition.X + item.ModelSize.X

                        image = New GraphicsImage(item.ModelPosition.X, item.ModelPosition.Y, imageWidth, imageHeight, 1, System.Windows.Media.Colors.Transparent, item.ModelImageSource, 0)
                        Me.defaultLayer.DrawCanvas.Add(image)
                        image.ScaleX *= item.ModelScale.X
                        image.ScaleY *= item.ModelScale.Y

                        image.RotateAngle = item.ModelAngle
                        image.Opacity = item.OpacityModel
                        image.RefreshDrawing()
                    Next
                    Exit Select

                Case "DeleteComand"

                    ' Live canvas positions, from the top down, so no offset is taken for earlier
                    ' deletions.
                    For Each item As CombineModelInstance In TryCast(command, CombineDeleteAction).ModelList.OrderByDescending(Function(m) GlobalDrawingState.CombineModelSettings.CanvasIndexOf(m))
                        Me.defaultLayer.DrawCanvas.DeleteAtIndex(GlobalDrawingState.CombineModelSettings.CanvasIndexOf(item))
                    Next

                    Exit Select
                Case "MoveBackComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveBackAction).ModelList
                        item.IsSelected = True
                    Next
                    ' Redo of a reorder runs the same MoveBack as the original step on the
                    ' reselected models.
                    MoveBack()
                    Exit Select
                Case "MoveFrontComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveFrontAction).ModelList
                        item.IsSelected = True
                    Next
                    ' As above, MoveFront is run again on the recorded models.
                    MoveFront()
                    Exit Select
                Case "RotateComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineRotateAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)
                    For Each g As GraphicsBase In selectedGraphics
                        ' Redo adds the recorded step again.
                        g.RotateAngle += (TryCast(command, CombineRotateAction).NewAngle)
                        g.RefreshDrawing()
                    Next
                    Exit Select

                Case "FlipComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineFlipAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)
                    For Each g As GraphicsBase In selectedGraphics
                        ' The same multiplication as the original flip is applied again.
                        g.ScaleX *= TryCast(command, CombineFlipAction).FlipValue.X
                        g.ScaleY *= TryCast(command, CombineFlipAction).FlipValue.Y
                        g.RefreshDrawing()
                    Next
                    Exit Select
                Case "OpacityComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineOpacityAction).ModelList
                        item.IsSelected = True

                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)


                    For Each g As GraphicsBase In selectedGraphics
                        ' Every selected graphic gets the one new opacity the action stored,
                        ' unlike undo, which restores per-model values.
                        g.Opacity = TryCast(command, CombineOpacityAction).NewOpacity
                        g.RefreshDrawing()
                    Next
                    Exit Select

                Case "MoveComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)

                    For Each g As GraphicsBase In selectedGraphics
                        ' The negated delta repeats the drag. A delta of (-30,-5) moves the
                        ' graphic by (30,5).
                        g.Move(-1 * (TryCast(command, CombineMoveAction).Delta.X), -1 * (TryCast(command, CombineMoveAction).Delta.Y))
                        g.RefreshDrawing()
                    Next
                    Dim count As Integer = 0
                    For Each item As CombineModelInstance In TryCast(command, CombineMoveAction).ModelList
                        item.ModelPosition = (TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage)).Position
                        count += 1
                    Next
                    Exit Select

                Case "ResizeComand"
                    For Each item As CombineModelInstance In TryCast(command, CombineResizeAction).ModelList
                        item.IsSelected = True
                    Next
                    Dim selectedGraphics As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)
                    For Each g As GraphicsBase In selectedGraphics

                        ' The handle goes back to the MoveTo point the drag ended at.
                        g.MoveHandleTo(New Point(TryCast(command, CombineResizeAction).MoveTo.X, TryCast(command, CombineResizeAction).MoveTo.Y), TryCast(command, CombineResizeAction).HandleNumber)
                        g.RefreshDrawing()
                    Next
                    Dim count As Integer = 0
                    For Each item As CombineModelInstance In TryCast(command, CombineResizeAction).ModelList
                        ' The model's size and position are read back from the graphic paired by
                        ' selection position.
                        item.ModelSize = New Point(TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage).Rectangle.Width, (TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage).Rectangle.Height))
                        item.ModelPosition = TryCast(HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)(count), GraphicsImage).Position
                        count += 1
                    Next
                    Exit Select

            End Select
            ' The action's own Redo then reapplies the model-side data.
            command.Redo()
        End Sub

        ''' <summary>
        ''' The step records each selected model's prior opacity before the new one is set.
        ''' </summary>
        Public Sub SetOpacity(ByVal opacity As Double)
            ' The canvas graphics change first; the models and the undo step follow below.
            For Each g As GraphicsBase In HelperFunctions.GetSelectedGraphicCollection(defaultLayer.DrawCanvas)
                g.Opacity = opacity
            Next

            Dim List As List(Of CombineModelInstance) = GlobalDrawingState.CombineModelSettings.ModelsList.Where(Function(k) k.IsSelected = True).Select(Function(k) k).ToList()
            ' With nothing selected there is nothing to record. The action must be made before the
            ' loop below overwrites OpacityModel, as it keeps each model's prior value.
            If List.Count = 0 Then Return
            _comandManager.AddAction(New CombineOpacityAction(List, opacity))

            For Each model As CombineModelInstance In GlobalDrawingState.CombineModelSettings.ModelsList
                If model.IsSelected Then
                    model.OpacityModel = opacity
                End If
            Next


        End Sub


        ''' <summary>
        ''' The canvas and the list are both reordered, so that list position p stays matched to
        ''' canvas index Count-1-p.
        ''' </summary>
        Public Sub MoveFront()
            HelperFunctions.MoveSelectionToFront(defaultLayer.DrawCanvas)
            GlobalDrawingState.CombineModelSettings.MoveFront()
        End Sub

        ''' <summary>
        ''' Same pairing as MoveFront, toward the back.
        ''' </summary>
        Public Sub MoveBack()
            HelperFunctions.MoveSelectionToBack(defaultLayer.DrawCanvas)
            GlobalDrawingState.CombineModelSettings.MoveBack()
        End Sub

        ''' <summary>
        ''' Clears only the canvas selection; the models' IsSelected flags are left as they are.
        ''' </summary>
        Public Sub UnselectAll()
            defaultLayer.DrawCanvas.UnselectAll()
        End Sub

        ''' <summary>
        ''' Undoes a move to front or back: the selected models and their graphics are taken out and
        ''' put back at their recorded canvas positions, rising, in the canvas and mirrored in the list.
        ''' </summary>
        Private Sub RestorePositions(ByVal positions As Dictionary(Of CombineModelInstance, Integer))
            ' Graphics and models are paired by position in their selections, then both are taken
            ' out. They are reinserted in rising order of recorded canvas index, so an earlier
            ' insert never shifts a later target. Example: with 3 models and one recorded at
            ' canvas 0, the list holds 2 after removal, so the model goes to list position 2-0=2
            ' (the bottom) and the graphic goes to canvas 0.
            Dim graphs As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(Me.DrawCanvas)
            Dim models As List(Of CombineModelInstance) = GlobalDrawingState.CombineModelSettings.ModelsList.Where(Function(k) k.IsSelected).ToList()
            GlobalDrawingState.DeleteCombineModel()
            For Each n As Integer In Enumerable.Range(0, models.Count).OrderBy(Function(k) positions(models(k)))
                Me.DrawCanvas.Insert(positions(models(n)), graphs(n))
                GlobalDrawingState.CombineModelSettings.ModelsList.Insert(GlobalDrawingState.CombineModelSettings.ModelsList.Count - positions(models(n)), models(n))
                models(n).IsSelected = True
            Next
        End Sub


        ''' <summary>
        ''' Adds the angle to each selected model and records the step; the canvas graphics are not
        ''' turned here.
        ''' </summary>
        Public Sub ApplyRotate(ByVal angle As Double)
            Dim List As List(Of CombineModelInstance) = GlobalDrawingState.CombineModelSettings.ModelsList.Where(Function(k) k.IsSelected = True).Select(Function(k) k).ToList()

            For Each item As CombineModelInstance In List
                item.ModelAngle += angle

            Next

            ' The step keeps the angle that was applied, which undo subtracts from each graphic.
            _comandManager.AddAction(New CombineRotateAction(List, angle))

        End Sub


        ''' <summary>
        ''' Multiplies each selected model's scale per axis: (1,1) flipped by (-1,1) becomes (-1,1).
        ''' Only the models change here.
        ''' </summary>
        Public Sub ApplyFlip(ByVal scale As Point)
            Dim List As List(Of CombineModelInstance) = GlobalDrawingState.CombineModelSettings.ModelsList.Where(Function(k) k.IsSelected = True).Select(Function(k) k).ToList()

            For Each item As CombineModelInstance In List
                item.ModelScale = New Point(item.ModelScale.X * scale.X, (item.ModelScale.Y * scale.Y))
            Next

            _comandManager.AddAction(New CombineFlipAction(List, scale))

        End Sub


    End Class
End Namespace
