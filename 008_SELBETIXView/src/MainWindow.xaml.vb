' Hosts the ribbon editor: each side of the chosen 3D model gets its own EditorWindow in
' ContentFrame, or a single CombineWindow takes over the frame instead. Ribbon handlers either run
' actions directly or build ActionState parameters through the property getters below, and many of
' those getters also create controls or change the ribbon as a side effect. The Action string
' picks what CreateNewModel does, either at once or later through the file manager's
' HideLoderAfterSave event when a save is asked for first. Tool settings live in the shared
' GlobalDrawingState, whose change and move events are copied back into the ribbon controls.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Ink
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports SELBETIX.Core
Imports DrawToolsLib
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports SELBETIX.Core.ViewModels
Imports System.ComponentModel
Imports SELBETIX.Core.Utils
Imports FontDialog
Imports VELDATIX.Ribbon

''' <summary>
''' Registered as WindowActionFactoryCommand.MainWindow during Window_Loaded and as
''' GlobalDrawingState.CurrentMain on pointer clicks, so command actions and the shared drawing
''' state reach this instance through those statics.
''' </summary>
Public Class MainWindow
    Inherits VELDATIX.Shared.SkinnedWindow

    ''' <summary>
    ''' Used for initiating FileManager instance.
    ''' </summary>
    ''' <remarks></remarks>
    Private _fileManager As FileManager
    Private _changed As Boolean = False
    Private visualColl As List(Of GraphicsBase)
    ''' <summary>
    ''' Tracks which tool model the visible settings panel edits. Each panel getter points
    ''' CurrentTool at a GlobalDrawingState model and binds the new panel to it, so edits in the
    ''' panel go straight into that shared model.
    ''' </summary>
    Public previewModel As New PreviewToolsModel
    Private _mainViewModel As MainViewModel
    Public CombineWnd As Controls.EditorWindows.CombineWindow
    Private Shared modelSetings As New Controls.UIControls.ModelSettingPanel()
    ''' <summary>
    ''' Backing store for the shared EnableRibbon flag: OpenNewModel sets it True and Close sets it
    ''' False. It is Shared, so it belongs to the type rather than to one window.
    ''' </summary>
    Private Shared f_enableRibbon As Boolean = False
    ''' <summary>
    ''' Read by NewEditorWindowActionParameter and handed to each new editor window's state,
    ''' together with ChildEditorWindowIndexID, which starts as IntegerRef.Nill.
    ''' </summary>
    Protected Friend ChildEditorWindowBeginDeltaPoint As New Core.PointRef(0, 0)
    Protected Friend ChildEditorWindowIndexID As Core.IntegerRef = Core.IntegerRef.Nill

    ''' <summary>
    ''' InitializeComponent runs first because the named ribbon parts used next only exist
    ''' afterwards. The combine tab is shown only for the DeLuxe edition, and the program tab only
    ''' while the user is not registered. ValueChanged is a routed event of DomainUpDown, so the
    ''' outline handler is attached in code with AddHandler.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()

        _fileManager = New FileManager()
        VELDATIX.Shared.ColorSchemes.ColorScheme.Scheme = VELDATIX.Shared.ColorSchemes.Scheme.Default ' set default skin
        rtCombine.Visibility = If(CurrentUser.DeLuxeVersion, Visibility.Visible, Visibility.Collapsed)
        rtProgram.Visibility = If(CurrentUser.RegisterVersion, Visibility.Collapsed, Visibility.Visible)
        dudOutlineWidth.AddHandler(Controls.UIControls.DomainUpDown.ValueChangedEvent, New RoutedEventHandler(AddressOf dudOutlineWidth_ValueChanged))
    End Sub

    ''' <summary>
    ''' Order matters: InitializeEditorState registers this window with the command factory before
    ''' any command can run, and the view model must exist before the recent list is assigned to it.
    ''' Editing controls stay disabled until a model is opened.
    ''' </summary>
    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        InitializeEditorState(Nothing)
        _mainViewModel = New MainViewModel()
        DataContext = _mainViewModel

        'subscribe for main state property changed
        AddHandler GlobalDrawingState.DrawingStateChanged, AddressOf GlobalDrawingState_DrawingStateChanged
        ' Move events carry no coordinates; GlobalDrawingState_Move reads the target point from
        ' GlobalDrawingState.MoveTo.
        AddHandler GlobalDrawingState.Move, AddressOf GlobalDrawingState_Move

        EnableControls(False)
        _mainViewModel.RecentList = _fileManager.OpenRecentFile()

    End Sub


    ''' <summary>
    ''' The recent list is written first, so it is kept even when closing is then cancelled. When
    ''' CreateNewModel handles ExitModel it closes the model and calls Close again, which brings the
    ''' window back here with CurrentModel Nothing, so only the combine-window check is left to run.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        If Not _mainViewModel Is Nothing Then
            _fileManager.SaveRecentFile(_mainViewModel.RecentList)
        End If
        If Not CurrentModel Is Nothing Then
            ' Tells CreateNewModel to close the model and then the window, whichever path reaches
            ' it: a direct call or the handler that runs after a save.
            Action = "ExitModel"
            If CurrentModel Is Nothing And CloseCombineWindow() Then
                CreateNewModel(Nothing, Nothing)
            ElseIf Not CurrentModel.IsChanged Then
                ' As with Exit, an unchanged model closes without asking.
                MyBase.OnClosing(e)
                Return
            ElseIf Not CurrentModel Is Nothing Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    MyBase.OnClosing(e)
                    Return
                End If
            End If
            ' With a changed model open, closing is cancelled here unless the user answered No. On
            ' Yes, the HideLoderAfterSave handler runs CreateNewModel with "ExitModel" after the
            ' save and closes the window from there. On Cancel, the window stays open.
            e.Cancel = True
        ElseIf Not CloseCombineWindow() Then
            ' A changed combine image is offered for saving first, as New and Open do.
            e.Cancel = True
        Else
            ' No model and no unsaved combine image: normal closing goes ahead.
            MyBase.OnClosing(e)
        End If
    End Sub

    ''' <summary>
    ''' Raised by the shared drawing state for each property change; only the names handled in
    ''' SetStateValuesToControls update a ribbon control.
    ''' </summary>
    Public Sub GlobalDrawingState_DrawingStateChanged(ByVal sender As Object, ByVal e As DrawingStateChangedEventArgs)
        'check: global state property was changed

        SetStateValuesToControls(e)
    End Sub

    ''' <summary>
    ''' GetActiveEditorWindow never returns Nothing, since it falls back to a new EditorWindow, so
    ''' the SelectedElement check is what keeps the move from running with no selection.
    ''' </summary>
    Public Sub GlobalDrawingState_Move(ByVal sender As Object, ByVal e As EventArgs)
        'check: global state property was changed
        If GetActiveEditorWindow.SelectedElement IsNot Nothing Then

            GetActiveEditorWindow.SelectedElement.Move(GlobalDrawingState.MoveTo.X, GlobalDrawingState.MoveTo.Y)

        End If
    End Sub

    ''' <summary>
    ''' Copies one changed GlobalDrawingState value into its ribbon control, picked by
    ''' ChangedPropertyName; names not listed change nothing. Any exception in the body is
    ''' swallowed, so a failed update leaves the controls as they were.
    ''' </summary>
    Public Sub SetStateValuesToControls(ByVal e As DrawingStateChangedEventArgs)

        Try
            If e.ChangedPropertyName = DrawingStatePropertiesNames.BorderThickness Then
                dudOutlineWidth.Value = GlobalDrawingState.BorderThickness
            End If

            If e.ChangedPropertyName = DrawingStatePropertiesNames.BorderColor Then
                clpkrForeground.SelectedColor = GlobalDrawingState.BorderColor
            End If

            If e.ChangedPropertyName = DrawingStatePropertiesNames.BackgroundColor Then
                clpkrBackground.SelectedColor = GlobalDrawingState.BackgroundColor
            End If

            If e.ChangedPropertyName = DrawingStatePropertiesNames.ToolType Then
                ' Choosing the rectangle tool clears the selection in every window in
                ' ContentFrame. Each child is cast to EditorWindowUIControl; a child of another
                ' type throws, and the Catch below ends the loop at that point.
                If GlobalDrawingState.ToolType = DrawingGenerals.ToolTypes.Rectangle Then

                    For Each ew As Core.Windows.EditorWindowUIControl In ContentFrame.Children
                        ew.DrawCanvas.UnselectAll()
                    Next

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Must run before any factory command executes: the factory reaches this window through its
    ''' shared MainWindow field.
    ''' </summary>
    Private Sub SetCommandState()
        WindowActionFactoryCommand.MainWindow = Me

    End Sub

    ''' <summary>
    ''' Shared flag with no change notification; readers only see the value when they query it.
    ''' </summary>
    Public Shared Property EnableRibbon As Boolean
        Get
            Return f_enableRibbon
        End Get
        Set(value As Boolean)
            f_enableRibbon = value
        End Set
    End Property
    Private Sub LoadContentControl()
        Dim control As New EditorWindow()
        ContentFrame.Children.Add(control)
        control = New EditorWindow()
        ContentFrame.Children.Add(control)
    End Sub
    ''' <summary>
    ''' Marks the current language button and registers the window with the command factory, in that
    ''' order.
    ''' </summary>
    Public Sub InitializeEditorState(ByVal finishDelegate As OnFinish)
        SetDefaultLocalization()
        SetCommandState()
    End Sub

    Public Delegate Sub OnFinish()


#Region "Loc part"
    ''' <summary>
    ''' Checks the ribbon language button whose CommandParameter equals the current language code,
    ''' both trimmed and lower-cased, so a parameter of " EN " matches "en". Items that are not
    ''' RibbonButtons or have no parameter are skipped, and no button is unchecked here.
    ''' </summary>
    Private Sub SetDefaultLocalization()
        For Each item As Object In rgGroupLanguages.Items
            If TypeOf (item) Is RibbonButton Then
                If Not CType(item, RibbonButton).CommandParameter Is Nothing Then
                    If CType(item, RibbonButton).CommandParameter.ToString.ToLower.Trim = MessageHelper.LanguageManager.CurrentLanguageCode.Trim.ToLower Then
                        CType(item, RibbonButton).IsChecked = True
                    End If
                End If
            End If
        Next
    End Sub


    Private Sub LanguageButton_Pressed(sender As Object, e As EventArgs)
        ' The CommandParameter object is converted to a String on its way into ChangeLanguage.
        ChangeLanguage(CType(sender, RibbonButton).CommandParameter)
    End Sub
    ''' <summary>
    ''' Change current language.
    ''' </summary>
    ''' <param name="languageCode">Code of current language.</param>
    ''' <remarks></remarks>
    Public Sub ChangeLanguage(ByVal languageCode As String)

        ' An empty code, or the current code once case and surrounding spaces are ignored, leaves
        ' the language unchanged; only a different code is written to the language manager.
        If String.IsNullOrEmpty(languageCode) Then Return

        If languageCode.Trim.ToLower = MessageHelper.LanguageManager.CurrentLanguageCode.Trim.ToLower Then
            Exit Sub

        End If

        MessageHelper.LanguageManager.CurrentLanguageCode = languageCode

    End Sub

#End Region
    ''' <summary>
    ''' Builds the window the next new-window action places: its canvas takes WindowWidth and
    ''' WindowHeight, which NewEditWindow sets just before. The mouse handler lets pointer clicks
    ''' choose the settings panel, and the window becomes the view model's selected editor window.
    ''' </summary>
    Public Sub SetNewEditorWindow()
        newEditorWindow = New EditorWindow()

        newEditorWindow.MainWindowParent = CurrentInstance

        newEditorWindow.DrawCanvas.Width = WindowWidth
        newEditorWindow.DrawCanvas.Height = WindowHeight

        AddHandler newEditorWindow.DrawCanvas.MouseLeftButtonDown, AddressOf drawCanvas_MouseLeftButtonDown
        _mainViewModel.SelectedEditoWindow = newEditorWindow
        newEditorWindow.LayersVM.MainVM = _mainViewModel
    End Sub

    ''' <summary>
    ''' Only the pointer tool reacts. The selection is read from the active editor window, which
    ''' need not be the sender, and its first shape decides which panel is shown. An empty selection
    ''' gives Nothing; TypeOf Nothing is False for every check, so no panel is added, though
    ''' ChangeTool is still called with Nothing.
    ''' </summary>
    Public Sub drawCanvas_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If GlobalDrawingState.ToolType = DrawingGenerals.ToolTypes.Pointer Then

            Dim currentAction As IAction = Nothing
            Dim actions() As IAction = Nothing

            Dim selectedShapes As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
            GlobalDrawingState.CurrentCanvas = GetActiveEditorWindow.DrawCanvas
            GlobalDrawingState.CurrentMain = Me
            GlobalDrawingState.ChangeTool(selectedShapes.FirstOrDefault)

            ' Several checks can set actions, and each later match replaces the earlier array, so
            ' the last matching type wins. Example: a first selected shape of type GraphicsBrush
            ' matches only the brush check and gets the brush panel.
            If TypeOf selectedShapes.FirstOrDefault Is GraphicsText Then

                ' Layout is brought up to date before the click position is stored. The position
                ' is taken relative to this window, not to the canvas.
                GetActiveEditorWindow.DrawCanvas.UpdateLayout()
                GlobalDrawingState.TextModel.X_Selected = e.GetPosition(Me).X
                GlobalDrawingState.TextModel.Y_Selected = e.GetPosition(Me).Y
                ' Reading the parameter property builds the TextPanel and points previewModel at
                ' the text model as a side effect.
                actions = New IAction() {New MenuActions.AddUserControlIntoPanelAction(AddTextPanelIntoAdditionalPanelActionParameter)}
            End If

            If TypeOf selectedShapes.FirstOrDefault Is GraphicsBrush Then

                actions = New IAction() {New MenuActions.AddUserControlIntoPanelAction(AddBrushPanelIntoAdditionalPanelActionParameter)}
            End If
            If TypeOf selectedShapes.FirstOrDefault Is GraphicsPolyLine Then

                actions = New IAction() {New MenuActions.AddUserControlIntoPanelAction(AddPenPanelIntoAdditionalPanelActionParameter)}
            End If

            If TypeOf selectedShapes.FirstOrDefault Is GraphicsEllipse OrElse _
               TypeOf selectedShapes.FirstOrDefault Is GraphicsPolygon OrElse _
               TypeOf selectedShapes.FirstOrDefault Is GraphicsRectangle OrElse _
               TypeOf selectedShapes.FirstOrDefault Is GraphicsLine OrElse _
                TypeOf selectedShapes.FirstOrDefault Is GraphicsArrow OrElse _
                TypeOf selectedShapes.FirstOrDefault Is GraphicsCheckMark OrElse _
                TypeOf selectedShapes.FirstOrDefault Is GraphicsRoundedSquare OrElse _
                TypeOf selectedShapes.FirstOrDefault Is GraphicsStar OrElse _
                 TypeOf selectedShapes.FirstOrDefault Is GraphicsNoSign OrElse _
                TypeOf selectedShapes.FirstOrDefault Is GraphicsRegistrationTarget OrElse _
                TypeOf selectedShapes.FirstOrDefault Is SELBETIX.Core.AdditionalShapes.Shapes.ThumbTaskAdditionalShape Then

                GlobalDrawingState.ShapeModel.X_Selected = e.GetPosition(Me).X
                GlobalDrawingState.ShapeModel.Y_Selected = e.GetPosition(Me).Y
                actions = New IAction() {New MenuActions.AddUserControlIntoPanelAction(AddShapePanelIntoAdditionalPanelActionParameter)}
            End If


            ' The actions run in array order, and each reference is released once it has executed.
            If Not actions Is Nothing Then
                For Each currentAction In actions
                    currentAction.ExecuteAction()
                    currentAction = Nothing
                Next
            End If
        End If
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Holds the window last built by SetNewEditorWindow. EditorWindowWithContainerParameter reads
    ''' it, so NewEditorWindowActionParameter has to be read first for it to hold the new window.
    ''' </summary>
    Public newEditorWindow As EditorWindow
    Private Function GetNewEditorWindow() As EditorWindow
        Return newEditorWindow
    End Function

    ''' <summary>
    ''' Picks the model at modelIndex in the combo list, copies the given file settings into it and
    ''' builds one editor window per side, returning those windows in side order. An index outside
    ''' the list changes nothing and returns an empty list.
    ''' </summary>
    Public Function GetModelList(ByVal modelIndex As Integer, ByVal ModelPath As String, ByVal hard As Boolean, ByVal books As Integer, ByVal color As System.Windows.Media.Color) As List(Of EditorWindow)

        Dim listEw As New List(Of EditorWindow)

        If (modelIndex >= 0) And (modelIndex < rcbModel.Items.Count) Then
            CurrentModel = rcbModel.Items.Item(modelIndex)
            CurrentModel.ModelPath = ModelPath
            CurrentModel.HardCover = hard
            CurrentModel.BookCount = books
            CurrentModel.TorusColor = color
            If Not CurrentModel.ModelPath Is Nothing Then
                ' Replaces the header set by the CurrentModel setter with the title plus the file
                ' name, the text after the last backslash: a path of folder\box.mdl adds box.mdl.
                ' A path with no backslash gives LastIndexOf -1, so the whole path is shown.
                rMenu.Header = f_currentModel.ModelTitle & " - " & f_currentModel.ModelPath.Substring(CurrentModel.ModelPath.LastIndexOf("\") + 1)
            End If

            ' This model drops its second side when it has more than one: two sides become one,
            ' three become two.
            If (CurrentModel.ModelName = "Model3D_SpecialReport") And (CurrentModel.ModelSides.Count > 1) Then
                CurrentModel.ModelSides.RemoveAt(1)
            End If

            GlobalDrawingState.Model = CurrentModel

            GlobalDrawingState.ToolType = Core.DrawingGenerals.ToolTypes.Pointer

            For Each Ms As ModelSide In CurrentModel.ModelSides
                NewEditWindow(Ms.Width, Ms.Height, Ms.SideName + " " + Ms.Width.ToString + "x" + Ms.Height.ToString)
                ' GetActiveEditorWindow is expected to return the window that the focus action in
                ' NewEditWindow has just made active; UpdateLayout measures it before it is added
                ' to the list.
                Me.GetActiveEditorWindow.UpdateLayout()
                listEw.Add(Me.GetActiveEditorWindow)
            Next
        End If
        Return listEw

    End Function

#End Region

    Public f_width As Double
    ''' <summary>
    ''' Set by NewEditWindow and read when the next editor window is built; with WindowHeight and
    ''' WindowName it carries one window's size and title from NewEditWindow to the parameter
    ''' getter.
    ''' </summary>
    Public Property WindowWidth() As Double
        Get
            Return f_width
        End Get
        Set(value As Double)
            f_width = value
        End Set
    End Property

    Public f_name As String
    Public Property WindowName() As String
        Get
            Return f_name
        End Get
        Set(value As String)
            f_name = value
        End Set
    End Property

    Public f_height As Double
    Public Property WindowHeight() As Double
        Get
            Return f_height
        End Get
        Set(value As Double)
            f_height = value
        End Set
    End Property

    Private f_existingModelSelected As Boolean
    ''' <summary>
    ''' Set True by OpenTemplate and False by the New button; rcbModel_SelectionChanged reads it
    ''' when a model is already open.
    ''' </summary>
    Public Property ExistingModelSelected() As Boolean
        Get
            Return f_existingModelSelected
        End Get
        Set(value As Boolean)
            f_existingModelSelected = value
        End Set
    End Property

    Private f_currentModel As Core.Model
    ''' <summary>
    ''' Setting the model also retitles the ribbon application menu with the model title, or clears
    ''' it for Nothing; GetModelList overwrites that header afterwards to add the file name.
    ''' </summary>
    Public Property CurrentModel() As Model
        Get
            Return f_currentModel
        End Get
        Set(value As Model)
            f_currentModel = value
            If (value IsNot Nothing) Then
                rMenu.Header = f_currentModel.ModelTitle
            Else
                rMenu.Header = String.Empty
            End If

        End Set
    End Property

    Private f_currentModelPanel As Controls.UIControls.ModelSettingPanel
    ''' <summary>
    ''' The settings panel for the open model, built in OpenNewModel and OpenTemplate and shown
    ''' again by AddModelPanel. Close sets it to Nothing.
    ''' </summary>
    Public Property CurrentModelPanel() As Controls.UIControls.ModelSettingPanel
        Get
            Return f_currentModelPanel
        End Get
        Set(value As Controls.UIControls.ModelSettingPanel)
            f_currentModelPanel = value
        End Set
    End Property

    Public f_modelSettings As Core.ViewModels.PreviewModel.ModelSettingsProperty
    ''' <summary>
    ''' Cleared at the start of OpenTemplate; when the file manager fills it while loading, its
    ''' values seed the model panel and it is cached in PreviewDictionary under the model type.
    ''' </summary>
    Public Property ModelSettings() As Core.ViewModels.PreviewModel.ModelSettingsProperty
        Get
            Return f_modelSettings
        End Get
        Set(value As Core.ViewModels.PreviewModel.ModelSettingsProperty)
            f_modelSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Each read creates a new EditorWindow through SetNewEditorWindow, so reading the property
    ''' twice builds two windows. The setter ignores its value.
    ''' </summary>
    Public Property NewEditorWindowActionParameter() As ActionState(Of ContentFieldState)
        Get

            Dim parameter As New ActionState(Of ContentFieldState)
            parameter.State.ChildEditorWindowBeginDeltaPoint = ChildEditorWindowBeginDeltaPoint

            SetNewEditorWindow()
            parameter.State.EditorWindowControl = Me.GetNewEditorWindow
            parameter.State.FieldContainer = Me.ContentFrame

            parameter.State.ChildEditorWindowIndexID = ChildEditorWindowIndexID
            parameter.State.ChildEditorWindowName = WindowName

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of ContentFieldState))

        End Set
    End Property

    ''' <summary>
    ''' Uses the window built most recently, not the active one, so it is meant to be read right
    ''' after NewEditorWindowActionParameter.
    ''' </summary>
    Public Function EditorWindowWithContainerParameter() As ActionState(Of EditorWindowWithContainerState)

        Dim parameter As New ActionState(Of EditorWindowWithContainerState)

        parameter.State.EditorWindowControl = Me.GetNewEditorWindow
        parameter.State.FieldContainer = Me.ContentFrame

        Return parameter
    End Function

    ''' <summary>
    ''' Each read builds a new TextPanel bound to GlobalDrawingState.TextModel, which previewModel
    ''' now tracks.
    ''' </summary>
    Public Property AddTextPanelIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get
            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)

            StateParametersAdditionPanel(parameter)

            Dim userPanel As New Controls.PanelUserControls.TextPanel
            parameter.State.UserPanel = userPanel
            previewModel.CurrentTool = GlobalDrawingState.TextModel
            userPanel.DataContext = previewModel.CurrentTool
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    Public Property AddShapePanelIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get
            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)

            StateParametersAdditionPanel(parameter)

            ' The panel gets True only when the tool button's header is the one the fill tool sets.
            Dim userPanel As New Controls.PanelUserControls.ShapePanel(rbtnTools.Header = Core.DrawingGenerals.ToolTypes.FloodFill.ToString())
            parameter.State.UserPanel = userPanel
            ' The shape panel edits the shared ShapeModel through previewModel, so changes reach
            ' the next shape drawn.
            previewModel.CurrentTool = GlobalDrawingState.ShapeModel
            userPanel.DataContext = previewModel.CurrentTool
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    ''' <summary>
    ''' Binds the combine settings panel to the shared combine settings; previewModel is left as it
    ''' was.
    ''' </summary>
    Public Property AddCombinePanelIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get
            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)

            StateParametersAdditionPanel(parameter)

            Dim userPanel As New Controls.PanelUserControls.CombineSettinsPanel
            parameter.State.UserPanel = userPanel

            userPanel.DataContext = GlobalDrawingState.CombineModelSettings

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    Private Sub StateParametersAdditionPanel(ByRef ActionState As ActionState(Of AdditionalPanelWithExpanderState))
        StateParametersAdditionPanel(Of AdditionalPanelWithExpanderState)(ActionState)
    End Sub

    ''' <summary>
    ''' Shared setup for the panel parameters: places the panel in AdditionalPanel and opens its
    ''' expander. AddEmptyPanelIntoAdditionalPanelActionParameter fills the same fields itself but
    ''' keeps the expander closed.
    ''' </summary>
    Private Sub StateParametersAdditionPanel(Of T As {AdditionalPanelWithExpanderState, New})(ByRef ActionState As ActionState(Of T))
        ActionState.State.PanelContainer = AdditionalPanel
        ActionState.State.Expander = ExpanderAdditionalPanel
        ActionState.State.IsExpanded = True
    End Sub

    ''' <summary>
    ''' Targets the active editor window with a step count of 1.
    ''' </summary>
    Public ReadOnly Property ExecuteActionStateParameter() As ActionState(Of ExecuteActionState)
        Get

            Dim parameter As New ActionState(Of ExecuteActionState)
            parameter.State.EditorWindowControl = GetActiveEditorWindow()
            parameter.State.MoveStepsCount = 1
            Return parameter
        End Get
    End Property

    ''' <summary>
    ''' Like every tool getter that takes rbtnTools, reading this renames the tools button at once,
    ''' before the action runs. The header text matters:
    ''' AddShapePanelIntoAdditionalPanelActionParameter compares it with the FloodFill name.
    ''' </summary>
    Public Property SelectEllipseShapeActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.ShapeType = Core.DrawingGenerals.ShapeTypes.Ellipse
            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Ellipse
            parameter.State.UserButton = Me.rbtnTools
            ' Icons are loaded from the application's own resources through pack URIs.
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/Ellipse.png"))
            Me.rbtnTools.Header = "Ellipse"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    ''' <summary>
    ''' Reads the spin box at the moment the property is read, so it carries the value that raised
    ''' ValueChanged.
    ''' </summary>
    Public Property ValueChangedOutlineWidthActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.BorderThickness = dudOutlineWidth.Value
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property ChangedBackgroundColorActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            ' Copies the shared color as it stands when the property is read.
            parameter.State.BackgroundColor = GlobalDrawingState.BackgroundColor
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property ChangedForegroundColorActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            ' Reads ForegroundColor from the shared state at the moment the property is read.
            parameter.State.ForegroundColor = GlobalDrawingState.ForegroundColor
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    ''' <summary>
    ''' Describes the active editor window: its drawing panel and its canvas background.
    ''' </summary>
    Public Property EditorWindowParameter() As ActionState(Of EditorWindowState)
        Get

            Dim parameter As New ActionState(Of EditorWindowState)

            parameter.State.EditorWindowControl = GetActiveEditorWindow()
            parameter.State.DrawingPanel = parameter.State.EditorWindowControl.DrawFieldPanel
            parameter.State.DrawingFieldBackGround = parameter.State.EditorWindowControl.DrawCanvas.Background
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of EditorWindowState))

        End Set
    End Property

    ''' <summary>
    ''' Zoom in and zoom out pass ZoomFactorValue, 2, with their zoom type; reset passes 1.0 with
    ''' the ZoomReset type.
    ''' </summary>
    Public ReadOnly Property ZoomInTransformEditorWindowParameter() As ActionState(Of TransformEditorWindowState)
        Get

            Dim parameter As New ActionState(Of TransformEditorWindowState)

            parameter.State.EditorWindowControl = GetActiveEditorWindow()
            parameter.State.DrawingPanel = parameter.State.EditorWindowControl.DrawFieldPanel
            parameter.State.DrawingFieldBackGround = parameter.State.EditorWindowControl.DrawCanvas.Background

            parameter.State.ZoomFactor = ZoomFactorValue
            parameter.State.ZoomType = SELBETIX.Core.ActionGenerals.ZoomType.ZoomIn
            Return parameter
        End Get
    End Property

    Public ReadOnly Property ZoomOutTransformEditorWindowParameter() As ActionState(Of TransformEditorWindowState)
        Get

            Dim parameter As New ActionState(Of TransformEditorWindowState)

            parameter.State.EditorWindowControl = GetActiveEditorWindow()
            parameter.State.DrawingPanel = parameter.State.EditorWindowControl.DrawFieldPanel
            parameter.State.DrawingFieldBackGround = parameter.State.EditorWindowControl.DrawCanvas.Background

            parameter.State.ZoomFactor = ZoomFactorValue
            parameter.State.ZoomType = SELBETIX.Core.ActionGenerals.ZoomType.ZoomOut
            Return parameter
        End Get
    End Property

    Public ReadOnly Property ZoomResetTransformEditorWindowParameter() As ActionState(Of TransformEditorWindowState)
        Get

            Dim parameter As New ActionState(Of TransformEditorWindowState)

            parameter.State.EditorWindowControl = GetActiveEditorWindow()
            parameter.State.DrawingPanel = parameter.State.EditorWindowControl.DrawFieldPanel
            parameter.State.DrawingFieldBackGround = parameter.State.EditorWindowControl.DrawCanvas.Background

            parameter.State.ZoomFactor = 1.0
            parameter.State.ZoomType = SELBETIX.Core.ActionGenerals.ZoomType.ZoomReset
            Return parameter
        End Get
    End Property

    ''' <summary>
    ''' Integer constant, converted to the Double zoom factor by the zoom in and zoom out
    ''' parameters.
    ''' </summary>
    Private Const ZoomFactorValue As Integer = 2

    Public Property AddPenPanelIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get
            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)

            StateParametersAdditionPanel(parameter)

            Dim userPanel As New Controls.PanelUserControls.PenPanel
            previewModel.CurrentTool = GlobalDrawingState.PenModel
            ' Copies the pen's own width into the global border thickness, so the outline control
            ' shows the pen width. With the pointer the state already holds the selected stroke's
            ' width, and the panel is only shown.
            If GlobalDrawingState.ToolType <> DrawingGenerals.ToolTypes.Pointer Then
                GlobalDrawingState.BorderThickness = GlobalDrawingState.PenModel.BorderThickness
            End If
            userPanel.DataContext = previewModel.CurrentTool
            parameter.State.UserPanel = userPanel
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    ''' <summary>
    ''' After Close sets CurrentModelPanel to Nothing, the panel handed over here is Nothing and the
    ''' expander stays closed.
    ''' </summary>
    Public Property AddEmptyPanelIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get

            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)
            parameter.State.PanelContainer = Me.AdditionalPanel
            parameter.State.Expander = Me.ExpanderAdditionalPanel
            parameter.State.IsExpanded = False
            parameter.State.UserPanel = CurrentModelPanel
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    Public Property AddBrushPanelIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get
            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)

            StateParametersAdditionPanel(parameter)

            Dim userPanel As New Controls.PanelUserControls.BrushPanel
            parameter.State.UserPanel = userPanel

            'default vale for brush; with the pointer the panel shows the selected stroke as it is
            If GlobalDrawingState.ToolType <> DrawingGenerals.ToolTypes.Pointer Then
                ' Chosen again while the brush is active, the selection held under it keeps its widths.
                GlobalDrawingState.IsReadingTool = True
                Try
                    GlobalDrawingState.BrushBorderThickness = 5
                    GlobalDrawingState.PenModel.BorderThickness = 5
                Finally
                    GlobalDrawingState.IsReadingTool = False
                End Try
            End If

            ' Pen and brush panels both bind to PenModel, so a width set in one shows in the
            ' other.
            previewModel.CurrentTool = GlobalDrawingState.PenModel
            userPanel.DataContext = previewModel.CurrentTool
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    Public Property AddCreateGradientIntoAdditionalPanelActionParameter() As ActionState(Of AdditionalPanelWithExpanderState)
        Get
            Dim parameter As New ActionState(Of AdditionalPanelWithExpanderState)

            StateParametersAdditionPanel(parameter)

            Dim userPanel As New Controls.PanelUserControls.CreateGradientPanel
            parameter.State.UserPanel = userPanel
            ' Binds the gradient panel to the shared gradient model.
            previewModel.CurrentTool = GlobalDrawingState.GradientModel
            userPanel.DataContext = previewModel.CurrentTool
            Return parameter
        End Get
        Set(ByVal value As ActionState(Of AdditionalPanelWithExpanderState))

        End Set
    End Property

    Public Property SelectCircleShapeActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.ShapeType = Core.DrawingGenerals.ShapeTypes.Circle
            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Circle
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/Circle.png"))
            Me.rbtnTools.Header = "Circle"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectRectangleShapeActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.ShapeType = Core.DrawingGenerals.ShapeTypes.Rectangle
            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Rectangle
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/Rectangle.png"))
            Me.rbtnTools.Header = "Rectangle"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property SelectSquareShapeActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.ShapeType = Core.DrawingGenerals.ShapeTypes.Square
            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Square
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/Square.png"))
            Me.rbtnTools.Header = "Square"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property SelectLineShapeActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.ShapeType = Core.DrawingGenerals.ShapeTypes.Line
            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Line
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolLine.png"))
            Me.rbtnTools.Header = "Line"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    ''' <summary>
    ''' Unlike SelectPolygonShapeActionParameter further down, this read-only variant also sets
    ''' ShapeType to Polygon.
    ''' </summary>
    Public ReadOnly Property SelectPolygonShapeActionName() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.ShapeType = Core.DrawingGenerals.ShapeTypes.Polygon
            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Polygon
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolPolygon.png"))
            Me.rbtnTools.Header = "Polygon"
            Return parameter
        End Get
    End Property
    ''' <summary>
    ''' Tip parameters set only the pen type and its icon; the selected tool and the tools button
    ''' header are left unchanged.
    ''' </summary>
    Public Property SelectPointTipActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.PenType = Core.DrawingGenerals.PenType.Point
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/TipPoint.png"))

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectVerticalTipActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.PenType = Core.DrawingGenerals.PenType.Vertical
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/TipVertical.png"))

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property SelectHorizontalTipActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.PenType = Core.DrawingGenerals.PenType.Horizontal
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/TipHorizontal.png"))

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property SelectBevelToLeftTipActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.PenType = Core.DrawingGenerals.PenType.BevelToLeft
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/TipBevelToLeft.png"))

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property SelectBevelToRightTipActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.PenType = Core.DrawingGenerals.PenType.BevelToRight
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/TipBevelToRight.png"))

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property
    Public Property SelectPenToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Pen
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolPen.png"))
            ' The header is the enum name, so it stays in step with the tool type's ToString.
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.Pen.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectBrushToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Brush
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolBrush.png"))
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.Brush.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    ''' <summary>
    ''' The eraser selects the same Brush tool type and header as the brush tool; in this parameter
    ''' only the icon differs.
    ''' </summary>
    Public Property SelectEraserToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Brush
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolEraser.png"))
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.Brush.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectFillToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.FloodFill
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolFill.png"))
            ' Shows the model settings panel, if a model is open, before the header changes to the
            ' fill tool's name.
            Me.AddModelPanel()
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.FloodFill.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    ''' <summary>
    ''' Uses the same icon as the flood fill tool.
    ''' </summary>
    Public Property SelectGradientFillToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.GradientFill
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolFill.png"))
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.GradientFill.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectImageToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Image
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/imageTool.png"))
            ' Shows the model settings panel, if a model is open, when the image tool is chosen.
            Me.AddModelPanel()
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.Image.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectTextToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Edittext
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/Text.png"))
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.Edittext.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectNoneToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Pointer
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolSelect.png"))
            Me.rbtnTools.Header = Core.DrawingGenerals.ToolTypes.Pointer.ToString()

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectPolygonShapeActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Polygon
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ToolPolygon.png"))
            Me.rbtnTools.Header = "Polygon"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectArrowToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Arrow
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/arrow.png"))
            ' The arrow and the shape tools below each bring the model panel forward and set a
            ' literal header text.
            Me.AddModelPanel()
            Me.rbtnTools.Header = "Arrow"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectCheckMarkToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Checkmark
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/checkmark.png"))
            Me.AddModelPanel()
            Me.rbtnTools.Header = "CheckMark"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectStarToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Star
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/starIcon.png"))
            Me.AddModelPanel()
            Me.rbtnTools.Header = "Star"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectRoundedSquareToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.RoundedSquare
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/square round corners.png"))
            Me.AddModelPanel()
            Me.rbtnTools.Header = "RoundedSquare"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectNoSignToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.NoSign
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/NoSign.png"))
            Me.AddModelPanel()
            Me.rbtnTools.Header = "NoSign"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    Public Property SelectRegistrationTargetToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.RegistrationTarget
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/RegistrationTarget.png"))
            Me.AddModelPanel()
            Me.rbtnTools.Header = "RegistrationTarget"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

    ''' <summary>
    ''' Each read adds a new ThumbTaskAdditionalShape to the active canvas and keeps the pointer
    ''' tool selected, while the tools button shows ThumbTask.
    ''' </summary>
    Public Property SelectThumbTaskToolActionParameter() As ActionState(Of GlobalDrawingActionState)
        Get

            Dim parameter As New ActionState(Of GlobalDrawingActionState)

            parameter.State.SelectedTool = Core.DrawingGenerals.ToolTypes.Pointer
            parameter.State.UserButton = Me.rbtnTools
            parameter.State.Image = New BitmapImage(New Uri("pack://application:,,,/Images/ThumbTask.png"))
            Me.GetActiveEditorWindow.DrawCanvas.Add(New Core.AdditionalShapes.Shapes.ThumbTaskAdditionalShape)
            Me.AddModelPanel()
            Me.rbtnTools.Header = "ThumbTask"

            Return parameter
        End Get
        Set(ByVal value As ActionState(Of GlobalDrawingActionState))

        End Set
    End Property

#Region "Menu methods"
    ''' <summary>
    ''' Returns this window; XmlIgnore keeps XmlSerializer from writing it if the window is ever
    ''' serialized.
    ''' </summary>
    <System.Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property CurrentInstance() As MainWindow
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The user settings come from the shared drawing state, not from this window.
    ''' </summary>
    Public ReadOnly Property CurrentUser() As Core.UserSettings
        Get
            Return GlobalDrawingState.CurrentUser
        End Get
    End Property

    Private Sub ContentFrame_SizeChanged(ByVal sender As System.Object, ByVal e As System.Windows.SizeChangedEventArgs)

        UpdateContentDimensions(ContentFrame)

    End Sub

    ''' <summary>
    ''' Redraws each EditorWindow child after the frame resizes; other children, such as the combine
    ''' window, are skipped.
    ''' </summary>
    Private Sub UpdateContentDimensions(ByVal container As Panel)

        For Each item In container.Children
            If TypeOf item Is EditorWindow Then
                TryCast(item, EditorWindow).Redraw()
            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns the first EditorWindow child whose IsActive is True, in child order; IsActive is
    ''' resolved by late binding on an Object. With no active window it returns a new, unattached
    ''' EditorWindow, so the result is never Nothing and calls on it change nothing on screen.
    ''' </summary>
    Public Function GetActiveEditorWindow() As EditorWindow

        If Not ContentFrame Is Nothing Then
            For Each item As Object In ContentFrame.Children
                If TypeOf (item) Is EditorWindow AndAlso item.IsActive Then
                    Return item
                End If
            Next
        End If

        Return New EditorWindow()

    End Function
    ''' <summary>
    ''' Quick-access save: does nothing while no model is open.
    ''' </summary>
    Private Sub rbtnQatSave_Pressed(sender As Object, e As EventArgs)
        If Not CurrentModel Is Nothing Then
            SaveModel()
        End If
    End Sub

    ''' <summary>
    ''' Pairs each model side with the ContentFrame child at a running index, makes that window
    ''' active and refreshes the side's image from it. The index advances only on EditorWindow
    ''' children, so a side that meets another kind of child is skipped and the next side checks the
    ''' same child. ContentFrame needs at least as many children as there are sides.
    ''' </summary>
    Public Sub UpdateModelSides()

        Dim index As Integer = 0

        If Not CurrentModel Is Nothing Then
            For Each ms As ModelSide In CurrentModel.ModelSides
                If TypeOf (ContentFrame.Children.Item(index)) Is EditorWindow Then
                    ContentFrame.Children.Item(index).UpdateLayout()
                    ms.WindowLink = ContentFrame.Children.Item(index)

                    ChangeActivewindow(ms.WindowLink)
                    ms.ImageSourseUpdate()
                    index = index + 1
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Opens a template file through the file manager and rebuilds the model panel from it.
    ''' ModelSettings is cleared first so settings from an earlier file cannot seed this one. When
    ''' the file manager reports failure or sets no model, only the lines after the If run.
    ''' </summary>
    Public Sub OpenTemplate(ByVal path As String)
        If Not CombineWnd Is Nothing Then
            ' An open combine window is taken off the frame; CombineWnd itself keeps its
            ' reference.
            ContentFrame.Children.Clear()
        End If
        ModelSettings = Nothing
        If _fileManager.OpenTemplate(CurrentInstance, path) AndAlso CurrentModel IsNot Nothing Then
            UpdateModelSides()
            AdditionalPanel.Children.Clear()
            CurrentModelPanel = New Controls.UIControls.ModelSettingPanel(CurrentModel, ContentFrame)
            CurrentModelPanel.CurrentUser = CurrentUser
            CurrentModelPanel.WindowsContainer = ContentFrame
            _mainViewModel.AddToRecent(CurrentModel.ModelPath)
            AdditionalPanel.Children.Add(CurrentModelPanel)

            ExpanderAdditionalPanel.IsExpanded = True
            ' Settings loaded with the file take priority over the model's own book count and
            ' cover type; the torus color is only copied from the model.
            If Not ModelSettings Is Nothing Then
                CurrentModelPanel.dudBooksCount.Value = ModelSettings.BooksCount
                CurrentModelPanel.Hardcover.IsChecked = ModelSettings.IsHard
                CurrentModelPanel.Paperback.IsChecked = ModelSettings.IsHard = False
            Else
                CurrentModelPanel.dudBooksCount.Value = CurrentModel.BookCount
                CurrentModelPanel.Hardcover.IsChecked = CurrentModel.HardCover
                CurrentModelPanel.Paperback.IsChecked = CurrentModel.HardCover = False
                CurrentModelPanel.clpkrBackground.SelectedColor = CurrentModel.TorusColor
            End If

            ' Any cache entry keyed by model name is dropped, and the settings, which may be
            ' Nothing, are stored under the model type name, replacing an existing entry.
            If PreviewDictionary.ModelSettingsDictionary.ContainsKey(CurrentModel.ModelName) Then
                PreviewDictionary.ModelSettingsDictionary.Remove(CurrentModel.ModelName)
            End If
            If PreviewDictionary.ModelSettingsDictionary.ContainsKey(CurrentModel.ModelType.ToString) Then
                PreviewDictionary.ModelSettingsDictionary(CurrentModel.ModelType.ToString) = ModelSettings
            Else
                PreviewDictionary.ModelSettingsDictionary.Add(CurrentModel.ModelType.ToString, ModelSettings)
            End If
        End If
        ' This runs even when no model was opened. Setting SelectedItem raises
        ' rcbModel_SelectionChanged with ExistingModelSelected already True.
        ExistingModelSelected = True
        rcbModel.SelectedItem = CurrentModel
    End Sub
    ''' <summary>
    ''' Uses the cached settings for this model type, or Nothing when there are none. Change flags
    ''' are reset by the save only when the project is written.
    ''' </summary>
    Private Sub rbtnQatSaveAs_Pressed(sender As Object, e As EventArgs)
        If Not CurrentModel Is Nothing Then
            Dim settings As Core.ViewModels.PreviewModel.ModelSettingsProperty = Nothing
            If PreviewDictionary.ModelSettingsDictionary.ContainsKey(CurrentModel.ModelType.ToString) Then

                settings = PreviewDictionary.ModelSettingsDictionary(CurrentModel.ModelType.ToString)
            End If
            ' The second argument is Nothing; the settings cached for the model type go with the
            ' save.
            _fileManager.SaveFileAs(CurrentInstance, Nothing, settings)
        End If
    End Sub

    ''' <summary>
    ''' Asks for a picture and places it, sized to the canvas, among the bottom images of the active
    ''' window. A cancelled dialog leaves FileName empty, so nothing happens.
    ''' </summary>
    Private Sub rbtnInsertPicture_Pressed(sender As Object, e As EventArgs)
        If Not GetActiveEditorWindow() Is Nothing Then

            Dim fileDialog As New System.Windows.Forms.OpenFileDialog
            fileDialog.Filter = "Png Format (*.png)|*.png|Jpg Format (*.jpg)|*.jpg|Bmp Format (*.bmp)|*.bmp|Gif Format (*.gif)|*.gif|Tiff Format (*.tiff)|*.tiff"
            fileDialog.ShowDialog()

            Dim filePath As String = String.Empty
            If Not String.IsNullOrEmpty(fileDialog.FileName) Then
                filePath = fileDialog.FileName

                Dim bmpImage = New BitmapImage
                bmpImage.BeginInit()
                bmpImage.UriSource = New Uri(filePath, UriKind.Absolute)
                bmpImage.EndInit()

                ' ImageIndex counts the pictures inserted this way, and both branches add one.
                ' Example: with two pictures already inserted the third goes in at index 2, above
                ' them and below everything added after them.
                If GetActiveEditorWindow.ImageIndex = 0 Then
                    GetActiveEditorWindow.ImageIndex = 1
                Else
                    GetActiveEditorWindow.ImageIndex += 1
                End If

                ' The picture is only inserted while a model is selected in the combo list; the
                ' count above has been raised either way.
                If rcbModel.SelectedIndex <> -1 Then

                    Dim index As Integer = GetActiveEditorWindow.ImageIndex
                    GetActiveEditorWindow.DrawCanvas.Insert(index - 1, New GraphicsImage(0, 0, GetActiveEditorWindow.DrawCanvas.Width, GetActiveEditorWindow.DrawCanvas.Height, 100, System.Windows.Media.Colors.Red, bmpImage, 1.0))
                    GetActiveEditorWindow.DrawCanvas.SelectAll()
                    HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Removes the item at ImageIndex minus one, where rbtnInsertPicture_Pressed put its last
    ''' picture, and lowers the count; with a count of 0 nothing happens.
    ''' </summary>
    Private Sub rbtnRemovePicture_Pressed(sender As Object, e As EventArgs)
        If Not GetActiveEditorWindow() Is Nothing Then
            Dim imageIndex As Integer = GetActiveEditorWindow.ImageIndex
            If imageIndex > 0 Then
                GetActiveEditorWindow.DrawCanvas.RemoveAt(GetActiveEditorWindow.ImageIndex - 1)
                GetActiveEditorWindow.ImageIndex -= 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no model open this simply closes the window, and OnClosing then deals with a combine
    ''' image. With a model open, ExitModel makes CreateNewModel close the model, save the recent
    ''' list and close the window, either now or after a requested save; Cancel leaves everything
    ''' open.
    ''' </summary>
    Private Sub rbtnQatExit_Pressed(sender As Object, e As EventArgs)
        If Not CurrentModel Is Nothing Then
            Action = "ExitModel"
            If CurrentModel Is Nothing And CloseCombineWindow() Then
                CreateNewModel(Nothing, Nothing)
            ElseIf CurrentModel IsNot Nothing And CurrentModel.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    CreateNewModel(Nothing, Nothing)
                End If
            Else
                CreateNewModel(Nothing, Nothing)
            End If
        Else
            MyBase.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clearing f_recentPath means CreateNewModel passes Nothing to OpenTemplate as the path unless
    ''' a path is handed in. Cancel in the prompt does nothing, and Action keeps its value until the
    ''' next command sets it.
    ''' </summary>
    Private Sub rbtnQatOpenTemplate_Pressed(sender As Object, e As EventArgs)
        Action = "OpenNewModel"
        f_recentPath = Nothing
        If CurrentModel Is Nothing And CloseCombineWindow() Then
            CreateNewModel(Nothing, Nothing)
        ElseIf Not CurrentModel Is Nothing Then
            If CurrentModel.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    CreateNewModel(Nothing, Nothing)
                End If
            Else
                CreateNewModel(Nothing, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Replaced by a new factory before most commands; the Escape handler reuses whichever instance
    ''' is current.
    ''' </summary>
    Private factory As New WindowActionFactoryCommand

    ''' <summary>
    ''' Runs the outline width command, then refreshes selected additional shapes, which read
    ''' GlobalDrawingState.BorderThickness; the refresh therefore comes after the command.
    ''' </summary>
    Private Sub dudOutlineWidth_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        factory = New WindowActionFactoryCommand
        factory.Execute(New Core.CommandParameterObject("ValueChangedOutlineWidthActionName", CurrentInstance))

        RefreshAdditionalShapesOutlineWidth()
    End Sub

    ''' <summary>
    ''' Tool and edit buttons: the button's CommandParameter is the router command name.
    ''' </summary>
    Private Sub rbtnCommand_Pressed(sender As Object, e As EventArgs)
        factory = New WindowActionFactoryCommand
        factory.Execute(New Core.CommandParameterObject(CType(sender, RibbonButton).CommandParameter, CurrentInstance))
    End Sub

    ''' <summary>
    ''' Only shapes deriving from AdditionalShapeBase can be refreshed: TryCast gives Nothing for
    ''' the rest, the IsSelected call throws and the Catch moves on to the next shape. Refresh gets
    ''' the current border thickness and Nothing for the other two arguments.
    ''' </summary>
    Public Sub RefreshAdditionalShapesOutlineWidth()
        Dim selectedShapes As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
        For i As Integer = 0 To selectedShapes.Count - 1
            Try
                If TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).IsSelected Then
                    TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).Refresh(Nothing, GlobalDrawingState.BorderThickness, Nothing)
                End If
            Catch ex As Exception

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Seeds the font dialog from the shared font settings and copies the chosen font back only
    ''' when ShowDialog returns True; Cancel leaves the shared settings untouched.
    ''' </summary>
    Private Sub rbtnFont_Pressed(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim dg As New FontDialogWindow()
        dg.Style = Application.Current.Resources("WindowDialogStyle")
        dg.Owner = Me
        Dim currentFont As New FontState
        currentFont.FontFamily = GlobalDrawingState.Font
        currentFont.FontSize = GlobalDrawingState.FontSize
        currentFont.FontStretch = GlobalDrawingState.FontStretch
        currentFont.FontStyle = GlobalDrawingState.FontStyle
        currentFont.FontWeight = GlobalDrawingState.FontWeight
        currentFont.FontDecorations = GlobalDrawingState.FontDecorations.TextDecorationCollection

        dg.SetPropertiesFromFontState(currentFont)
        If dg.ShowDialog.Value Then
            Dim selectedFont = dg.GetFontState
            GlobalDrawingState.Font = selectedFont.FontFamily
            GlobalDrawingState.FontSize = selectedFont.FontSize
            GlobalDrawingState.FontStretch = selectedFont.FontStretch
            GlobalDrawingState.FontStyle = selectedFont.FontStyle
            GlobalDrawingState.FontWeight = selectedFont.FontWeight
            GlobalDrawingState.FontDecorations.TextDecorationCollection = selectedFont.FontDecorations
        End If

    End Sub

#End Region

    ''' <summary>
    ''' V, with F23 not held, switches to no tool through the SelectNoneActionName command. Escape
    ''' first finishes any drawing in progress, then selects no tool and clears the active canvas
    ''' selection.
    ''' </summary>
    Private Sub frmMainWindow_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)

        If e.Key = Input.Key.V And e.KeyboardDevice.IsKeyDown(Key.F23) = False Then
            factory = New WindowActionFactoryCommand
            factory.Execute(New Core.CommandParameterObject("SelectNoneActionName", CurrentInstance))
        ElseIf e.Key = Input.Key.Escape Then
            factory.Execute(New Core.CommandParameterObject("FinishDravingCanvasAction", Me))
            factory.Execute(New Core.CommandParameterObject("SelectNoneActionName", WindowActionFactoryCommand.MainWindow))
            GetActiveEditorWindow.DrawCanvas.UnselectAll()
        End If

    End Sub

    ''' <summary>
    ''' Any mouse movement over the window re-enables the File tab, which OpenNewModel disables.
    ''' </summary>
    Private Sub Window_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
        If Not Me.rtFile.IsEnabled Then
            Me.rtFile.IsEnabled = True
        End If

    End Sub

    ''' <summary>
    ''' With no model open, a new combo selection first offers to close the combine window, and if
    ''' that is cancelled the handler returns at once. Afterwards every ContentFrame child, each
    ''' taken as an EditorWindow, is made active in turn, so the last one ends up active.
    ''' </summary>
    Private Sub rcbModel_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

        If rcbModel.SelectedIndex <> -1 Then
            If CurrentModel IsNot Nothing Then
                If Not ExistingModelSelected Then
                    If CurrentModel Is Nothing Then
                        OpenNewModel()
                    End If
                End If
            Else
                If Not CloseCombineWindow() Then Return
                OpenNewModel()
            End If


        End If
        For Each item As EditorWindow In ContentFrame.Children
            ChangeActivewindow(item)
        Next
    End Sub

    ''' <summary>
    ''' Turns the combo selection into a fresh, unsaved model. ModelPath is cleared, so SaveModel
    ''' later takes the Save As path. Each side gets its own editor window, linked back through
    ''' WindowLink.
    ''' </summary>
    Public Sub OpenNewModel()
        EnableRibbon = True

        Me.CurrentModel = rcbModel.SelectedItem
        CurrentModel.ModelPath = Nothing
        GlobalDrawingState.ToolType = Core.DrawingGenerals.ToolTypes.Pointer
        factory = New WindowActionFactoryCommand
        factory.Execute(New Core.CommandParameterObject("SelectNoneActionName", CurrentInstance))
        ' As in GetModelList, the second side of this model is removed when it has more than one.
        If (CurrentModel.ModelName = "Model3D_SpecialReport") And (CurrentModel.ModelSides.Count > 1) Then
            CurrentModel.ModelSides.RemoveAt(1)
        End If
        GlobalDrawingState.Model = CurrentModel

        For Each face As ModelSide In CurrentModel.ModelSides
            NewEditWindow(face.Width, face.Height, face.SideName + " " + face.Width.ToString + "x" + face.Height.ToString)
            Me.GetActiveEditorWindow.UpdateLayout()
            face.WindowLink = Me.GetActiveEditorWindow
            ' The Top side's default layer is centred horizontally.
            If (face.SideName.Equals("Top")) Then
                TryCast(face.WindowLink, EditorWindow).defaultLayer.HorizontalAlignment = System.Windows.HorizontalAlignment.Center
            End If
        Next
        CurrentModelPanel = New Controls.UIControls.ModelSettingPanel(CurrentModel, ContentFrame)
        CurrentModelPanel.CurrentUser = CurrentUser
        CurrentModelPanel.WindowsContainer = ContentFrame

        Me.AdditionalPanel.Children.Clear()
        Me.AdditionalPanel.Children.Add(CurrentModelPanel)
        ExpanderAdditionalPanel.IsExpanded = True


        ' Settings cached for this model type by an earlier model are removed, so the fresh model
        ' starts without them.
        If PreviewDictionary.ModelSettingsDictionary.ContainsKey(CurrentModel.ModelType.ToString) Then
            PreviewDictionary.ModelSettingsDictionary.Remove(CurrentModel.ModelType.ToString)

        End If
        EnableControls(True)
        ' The File tab stays disabled until the next mouse move over the window, and the tool
        ' settings tab is brought forward.
        Me.rtFile.IsEnabled = False
        Me.rtToolSettings.IsSelected = True
    End Sub

    Public Function ChangeBooksCount(ByVal count As Integer)
        ' Only books-in-box models react to the book count. For every other model type this method
        ' does nothing.
        If CurrentModel.ModelType = Core.ModelTypes.BooksInBox Then

            TryCast(Me.ContentFrame.Children.Item(0), EditorWindow).IsChanged = True

            ' Three sides plus two per book are shown. Example: a count of 2 gives 7, so sides 0
            ' to 6 are active and visible and any further sides are inactive and collapsed. Side
            ' index i is paired with ContentFrame child i.
            Dim sideCount As Integer = 3 + (2 * count)
            For index As Integer = 0 To CurrentModel.ModelSides.Count - 1
                If index < sideCount Then
                    CurrentModel.ModelSides.Item(index).IsActive = True
                    ContentFrame.Children.Item(index).Visibility = Visibility.Visible
                Else
                    CurrentModel.ModelSides.Item(index).IsActive = False
                    ContentFrame.Children.Item(index).Visibility = Visibility.Collapsed

                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the color from its four channels, stores it as the shared background, refills the
    ''' selected additional shapes and then clears the active canvas selection.
    ''' </summary>
    Private Sub clpkrBackground_SelectColorChanged(ByVal c As System.Windows.Media.Color)
        GlobalDrawingState.BackgroundColor = System.Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)

        'replace fill color in selected model shape
        RefreshAdditionalShapesObjectFillColor()
        GetActiveEditorWindow.DrawCanvas.UnselectAll()

    End Sub

    ''' <summary>
    ''' The foreground picker sets the shared border color, then recolors the selected additional
    ''' shapes.
    ''' </summary>
    Private Sub clpkrForeground_SelectColorChanged(ByVal c As System.Windows.Media.Color)

        GlobalDrawingState.BorderColor = System.Windows.Media.Color.FromArgb(c.A, c.R, c.G, c.B)

        RefreshAdditionalShapesObjectColor()

    End Sub
    ''' <summary>
    ''' Same pattern as RefreshAdditionalShapesOutlineWidth, passing only the border color.
    ''' </summary>
    Public Sub RefreshAdditionalShapesObjectColor()
        Dim selectedShapes As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
        For i As Integer = 0 To selectedShapes.Count - 1
            Try
                If TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).IsSelected Then
                    TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).Refresh(GlobalDrawingState.BorderColor, Nothing, Nothing)
                End If
            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Passes only the fill color, and also clears IsSelected on each shape it refills.
    ''' </summary>
    Public Sub RefreshAdditionalShapesObjectFillColor()
        Dim selectedShapes As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
        For i As Integer = 0 To selectedShapes.Count - 1
            Try
                If TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).IsSelected Then
                    TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).Refresh(Nothing, Nothing, GlobalDrawingState.BackgroundColor)
                    TryCast(selectedShapes(i), Core.AdditionalShapes.Shapes.AdditionalShapeBase).IsSelected = False
                End If
            Catch ex As Exception

            End Try

        Next
    End Sub

    ''' <summary>
    ''' Builds one editor window for a model side. Width, height and name are set first, then the
    ''' array is built left to right, so NewEditorWindowActionParameter creates the window before
    ''' EditorWindowWithContainerParameter reads it for the focus action. The return value is always
    ''' Nothing.
    ''' </summary>
    Public Function NewEditWindow(ByVal width As Double, ByVal height As Double, ByVal name As String)

        Dim currentAction As IAction = Nothing
        Dim actions() As IAction = Nothing
        CurrentInstance.WindowWidth = width
        CurrentInstance.WindowHeight = height
        CurrentInstance.WindowName = name
        actions = New IAction() {New MenuActions.NewEditorWindowAction(CurrentInstance.NewEditorWindowActionParameter), New ChangeWindowFocusAction(CurrentInstance.EditorWindowWithContainerParameter)}
        If Not actions Is Nothing Then
            For Each currentAction In actions
                currentAction.ExecuteAction()
                currentAction = Nothing
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Shows the model panel parameter with the expander closed; after Close that panel is Nothing.
    ''' </summary>
    Public Function AddEmptyPanel()
        Dim currentAction As IAction = Nothing
        Dim actions() As IAction = Nothing
        actions = New IAction() {New MenuActions.AddUserControlIntoPanelAction(CurrentInstance.AddEmptyPanelIntoAdditionalPanelActionParameter)}


        If Not actions Is Nothing Then
            For Each currentAction In actions
                currentAction.ExecuteAction()
                currentAction = Nothing
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Closes one editor window with the parameter that window supplies itself.
    ''' </summary>
    Public Function CloseWindow(edit As EditorWindow)

        Dim currentAction As IAction = Nothing
        Dim actions() As IAction = Nothing
        actions = New IAction() {New CloseEditorWindowAction(edit.EditorWindowActionParameter)}

        If Not actions Is Nothing Then
            For Each currentAction In actions
                currentAction.ExecuteAction()
                currentAction = Nothing
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns True when there is no combine window or it was removed, and False when the user
    ''' cancelled or SaveImage returned False. A changed image gets the save prompt and, once
    ''' removed, the empty panel; an unchanged one is removed without replacing the panel. Both
    ''' paths clear the combined models list.
    ''' </summary>
    Public Function CloseCombineWindow() As Boolean
        If Not CombineWnd Is Nothing Then
            If CombineWnd.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show("Save combine image?", "Close", MessageBoxButton.YesNoCancel)
                Dim isOk As Boolean = True
                If res = MessageBoxResult.Yes Then
                    isOk = CombineWnd.SaveImage()
                End If
                If res <> MessageBoxResult.Cancel And isOk Then
                    ContentFrame.Children.Remove(CombineWnd)
                    CombineWnd = Nothing
                    GlobalDrawingState.CombineModelSettings.ModelsList.Clear()
                    AddEmptyPanel()
                    Return True
                End If
                Return False
            Else
                ContentFrame.Children.Remove(CombineWnd)
                CombineWnd = Nothing
                GlobalDrawingState.CombineModelSettings.ModelsList.Clear()
                Return True
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Ends the current model; the argument is not read. Controls are disabled, the model and its
    ''' panel are cleared and the empty panel is shown before the windows close.
    ''' </summary>
    Public Overloads Function Close(model As Core.Model)
        EnableRibbon = False
        EnableControls(False)
        CurrentModel = Nothing
        CurrentModelPanel = Nothing
        AddEmptyPanel()
        ExpanderAdditionalPanel.IsExpanded = False
        Dim count As Integer = ContentFrame.Children.Count

        ' Children are closed from the last index down; if closing removes a child, the lower
        ' indices stay valid.
        While count > 0
            count = count - 1
            CloseWindow(TryCast(ContentFrame.Children.Item(count), EditorWindow))
        End While

        ' Clearing the combo selection raises rcbModel_SelectionChanged with index -1, which opens
        ' nothing.
        rcbModel.SelectedIndex = -1
        Return Nothing

    End Function

    ''' <summary>
    ''' Runs the focus action for the given window, using the parameter that window supplies.
    ''' </summary>
    Public Sub ChangeActivewindow(edit As EditorWindow)

        Dim currentAction As IAction = Nothing
        Dim actions() As IAction = Nothing
        actions = New IAction() {New ChangeWindowFocusAction(edit.EditorWindowWithContainerParameter)}

        If Not actions Is Nothing Then
            For Each currentAction In actions
                currentAction.ExecuteAction()
                currentAction = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' Acts only when a model panel exists, and replaces whatever AdditionalPanel held.
    ''' </summary>
    Public Sub AddModelPanel()
        If CurrentModelPanel IsNot Nothing Then
            AdditionalPanel.Children.Clear()
            AdditionalPanel.Children.Add(CurrentModelPanel)
            ExpanderAdditionalPanel.IsExpanded = True
        End If
    End Sub

    Private Sub rtFaceEditor_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        AddModelPanel()
    End Sub

    ''' <summary>
    ''' Selects everything in each editor window, in its selected layer's canvas when a layer is
    ''' chosen and otherwise in the window's main canvas, and sets IsSelected on each selected
    ''' graphic.
    ''' </summary>
    Private Sub SelectAllButton_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        For Each ew As EditorWindow In ContentFrame.Children
            If Not ew.LayersVM.SelectedLayer Is Nothing Then
                ew.LayersVM.SelectedLayer.DrawCanvas.SelectAll()
                Dim graph As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(ew.LayersVM.SelectedLayer.DrawCanvas)
                For Each item In graph
                    item.IsSelected = True
                Next
            Else
                ew.DrawCanvas.SelectAll()
                Dim graph As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(ew.DrawCanvas)
                For Each item In graph
                    item.IsSelected = True
                Next
            End If

        Next

    End Sub

    Private Sub rbtnQatPrint_Pressed(sender As Object, e As EventArgs)

    End Sub

    Private Sub rbtnPrint_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        PrintActiveWindow()
    End Sub

    Private Sub rbnt_FaceEditor_Pressed(ByVal sender As Object, ByVal e As System.EventArgs)
        AddModelPanel()
    End Sub

    ''' <summary>
    ''' Unlike the insert picture button, this puts the image at index 0, below everything else,
    ''' without changing ImageIndex and without checking the model selection.
    ''' </summary>
    Private Sub rbtnOpen_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Not GetActiveEditorWindow() Is Nothing Then

            Dim fileDialog As New System.Windows.Forms.OpenFileDialog
            fileDialog.Filter = "Png Format (*.png)|*.png|Jpg Format (*.jpg)|*.jpg|Bmp Format (*.bmp)|*.bmp|Gif Format (*.gif)|*.gif|Tiff Format (*.tiff)|*.tiff"
            fileDialog.ShowDialog()

            Dim filePath As String = String.Empty
            If Not String.IsNullOrEmpty(fileDialog.FileName) Then
                filePath = fileDialog.FileName

                Dim bmpImage = New BitmapImage
                bmpImage.BeginInit()
                bmpImage.UriSource = New Uri(filePath, UriKind.Absolute)
                bmpImage.EndInit()
                GetActiveEditorWindow.DrawCanvas.Insert(0, New GraphicsImage(0, 0, GetActiveEditorWindow.DrawCanvas.Width, GetActiveEditorWindow.DrawCanvas.Height, 100, System.Windows.Media.Colors.Red, bmpImage, 1.0))
                GetActiveEditorWindow.DrawCanvas.SelectAll()
                HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Unregistered users get the watermark made visible before the print dialog opens. It is
    ''' collapsed again whether the print is confirmed or cancelled.
    ''' </summary>
    Public Sub PrintActiveWindow()
        If Not GetActiveEditorWindow Is Nothing Then
            If Not CurrentUser.RegisterVersion Then
                GetActiveEditorWindow.WaterMark.Visibility = Visibility.Visible
            End If

            Dim printDlg As New PrintDialog()
            If (printDlg.ShowDialog() = True) Then
                ' The view grid is measured against the printable area and arranged at its desired
                ' size before printing; a failure while printing is swallowed.
                Dim printGrid As Grid = CType(GetActiveEditorWindow.View, Grid)
                printGrid.Measure(New Size(printDlg.PrintableAreaWidth, printDlg.PrintableAreaHeight))
                printGrid.Arrange(New Rect(New Point(0, 0), printGrid.DesiredSize))

                Try
                    printDlg.PrintVisual(printGrid, GetActiveEditorWindow.Name)
                Catch ex As Exception

                End Try
            End If
            GetActiveEditorWindow.WaterMark.Visibility = Visibility.Collapsed
        End If
    End Sub

    ''' <summary>
    ''' With a combine window open, the combine view and its selected shapes are flipped; otherwise
    ''' the active editor's selection is. Multiplying ScaleX by -1 toggles it: 1 becomes -1, and a
    ''' second press restores 1.
    ''' </summary>
    Private Sub ribBtn_FlipHorizontal_Pressed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedShapes As List(Of GraphicsBase)
        If Not CombineWnd Is Nothing Then
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(CombineWnd.DrawCanvas)
            CombineWnd.ApplyFlip(New Point(-1, 1))

        Else
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
        End If
        For Each graphicElement As GraphicsBase In selectedShapes
            graphicElement.ScaleX *= -1
            graphicElement.RefreshDrawing()
        Next
    End Sub

    ''' <summary>
    ''' Same as the horizontal flip, on the Y axis.
    ''' </summary>
    Private Sub ribBtn_FlipVertical_Pressed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedShapes As List(Of GraphicsBase)
        If Not CombineWnd Is Nothing Then
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(CombineWnd.DrawCanvas)
            CombineWnd.ApplyFlip(New Point(1, -1))

        Else
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
        End If
        For Each graphicElement As GraphicsBase In selectedShapes
            graphicElement.ScaleY *= -1
            graphicElement.RefreshDrawing()
        Next
    End Sub

    ''' <summary>
    ''' The angle comes from the combine or the editor text box; text that does not parse stops the
    ''' handler. The text is reduced Mod 360 and read back, so 450 becomes 90 and -400 becomes -40.
    ''' Each shape's angle is set to the negative value, not added to it: pressing twice with 90
    ''' leaves -90.
    ''' </summary>
    Private Sub ribBtn_RotateCCW_Pressed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedShapes As List(Of GraphicsBase)
        Dim rotateAngle As Double = 0
        If Not CombineWnd Is Nothing Then
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(CombineWnd.DrawCanvas)
            If Not Double.TryParse(textBox_RotateAngelModel.Text, rotateAngle) Then Return
            textBox_RotateAngelModel.Text = (rotateAngle Mod 360)
            rotateAngle = Double.Parse(textBox_RotateAngelModel.Text)
            CombineWnd.ApplyRotate(-1 * rotateAngle)
        Else
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
            If Not Double.TryParse(textBox_RotateAngel.Text, rotateAngle) Then Return
            textBox_RotateAngel.Text = (rotateAngle Mod 360)
            rotateAngle = Double.Parse(textBox_RotateAngel.Text)
        End If

        For Each graphicElement As GraphicsBase In selectedShapes
            graphicElement.RotateAngle = -1 * rotateAngle
            graphicElement.RefreshDrawing()
        Next
    End Sub

    ''' <summary>
    ''' Same steps with the positive angle; an entered 90 sets each selected shape to 90, however
    ''' often it is pressed.
    ''' </summary>
    Private Sub ribBtn_RotateCW_Pressed(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedShapes As List(Of GraphicsBase)
        Dim rotateAngle As Double = 0
        If Not CombineWnd Is Nothing Then
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(CombineWnd.DrawCanvas)
            If Not Double.TryParse(textBox_RotateAngelModel.Text, rotateAngle) Then Return
            textBox_RotateAngelModel.Text = (rotateAngle Mod 360)
            rotateAngle = Double.Parse(textBox_RotateAngelModel.Text)
            CombineWnd.ApplyRotate(rotateAngle)
        Else
            selectedShapes = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)
            If Not Double.TryParse(textBox_RotateAngel.Text, rotateAngle) Then Return
            textBox_RotateAngel.Text = (rotateAngle Mod 360)
            rotateAngle = Double.Parse(textBox_RotateAngel.Text)
        End If

        For Each graphicElement As GraphicsBase In selectedShapes
            graphicElement.RotateAngle = rotateAngle
            graphicElement.RefreshDrawing()
        Next
    End Sub

    ''' <summary>
    ''' Sets an absolute angle from the spin box. Images and rectangle-based shapes also get a
    ''' RotateTransform about their rectangle centre: Left 10 and width 100 give a centre x of 60.
    ''' Other shapes only get RotateAngle.
    ''' </summary>
    Private Sub rotateAngel_ValueChaned(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        Dim selectedShapes As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(GetActiveEditorWindow.DrawCanvas)

        For Each graphicElement As GraphicsBase In selectedShapes
            graphicElement.RotateAngle = e.NewValue
            If TypeOf graphicElement Is GraphicsImage Then
                graphicElement.Transform = New System.Windows.Media.RotateTransform(graphicElement.RotateAngle, TryCast(graphicElement, GraphicsImage).Left + TryCast(graphicElement, GraphicsImage).Rectangle.Width / 2, TryCast(graphicElement, GraphicsImage).Top + TryCast(graphicElement, GraphicsImage).Rectangle.Height / 2)
            End If
            If TypeOf graphicElement Is GraphicsRectangleBase Then
                graphicElement.Transform = New System.Windows.Media.RotateTransform(graphicElement.RotateAngle, TryCast(graphicElement, GraphicsRectangleBase).Left + TryCast(graphicElement, GraphicsRectangleBase).Rectangle.Width / 2, TryCast(graphicElement, GraphicsRectangleBase).Top + TryCast(graphicElement, GraphicsRectangleBase).Rectangle.Height / 2)
            End If

            graphicElement.RefreshDrawing()
        Next
    End Sub

    ''' <summary>
    ''' Checks the current text plus the typed characters against mask and blocks input that would
    ''' not match. The typed text is appended at the end, whatever the caret position.
    ''' </summary>
    Private Sub textBox_RotateAngel_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs)
        Dim rx As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex(mask)
        If Not rx.IsMatch(TryCast(sender, System.Windows.Controls.TextBox).Text & e.Text) Then
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' An optional leading digit or minus sign, then digits or commas, at most one dot and more
    ''' digits. Example: -12,5 and 3.25 match; 1-2 and 1.2.3 do not.
    ''' </summary>
    Private Const mask As String = "^(\d|-)?(\d|,)*\.?\d*$"

    ''' <summary>
    ''' Pressing the tools button clears the active canvas selection first.
    ''' </summary>
    Private Sub rbtnTools_PreviewMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        GetActiveEditorWindow.DrawCanvas.UnselectAll()

    End Sub

    ''' <summary>
    ''' With a combine window open, its model list is opened and focused; otherwise a combine window
    ''' is created after the usual save prompt.
    ''' </summary>
    Private Sub rbtnAddModel_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.OpenModel(_mainViewModel)
            CombineWnd.Focus()
        Else
            CreateCombineWindow()
        End If

    End Sub

    ''' <summary>
    ''' Reorders the active canvas selection in the drawing order.
    ''' </summary>
    Private Sub rbtnItemToBack_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HelperFunctions.MoveSelectionToBack(GetActiveEditorWindow.DrawCanvas)
    End Sub

    Private Sub rbtnItemToFront_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HelperFunctions.MoveSelectionToFront(GetActiveEditorWindow.DrawCanvas)
    End Sub

    Private Sub sldrOpacity_ValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double))

    End Sub

    Private Sub rbtnSaveImage_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.SaveImage()
        End If
    End Sub

    Private Sub rbtnToFront_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.ApplyAction(Controls.EditorWindows.CombineWindow.WorkMode.ToFront, EventArgs.Empty)
        End If
    End Sub

    Private Sub rbtnToBack_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.ApplyAction(Controls.EditorWindows.CombineWindow.WorkMode.ToBack, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Clicking the combine tab creates the combine window if none exists yet.
    ''' </summary>
    Private Sub rtCombine_PreviewMouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If CombineWnd Is Nothing Then
            CreateCombineWindow()
        End If
    End Sub

    ''' <summary>
    ''' Sets NewCombine and offers to save a changed model first; with no model or an unchanged one,
    ''' CreateNewModel runs at once. Cancel leaves everything as it is.
    ''' </summary>
    Public Sub CreateCombineWindow()

        Action = "NewCombine"
        If Not CurrentModel Is Nothing Then
            If CurrentModel.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    CreateNewModel(Nothing, Nothing)
                End If
                ' On No, CreateNewModel has just selected the combine tab; that selection is
                ' cleared again afterwards.
                If res = MessageBoxResult.No Then
                    rtCombine.IsSelected = False
                End If
            Else
                CreateNewModel(Nothing, Nothing)
            End If
        Else
            CreateNewModel(Nothing, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Opacity is applied when the mouse is released over the slider, not on every value change.
    ''' </summary>
    Private Sub sldrOpacity_PreviewMouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.SetOpacity(sldrOpacity.Value)
        End If
    End Sub

    Private f_action As String
    ''' <summary>
    ''' Names the step CreateNewModel performs: NewModel, OpenNewModel, NewCombine, CloseModel or
    ''' ExitModel. Any other value, including the empty string it is reset to, makes CreateNewModel
    ''' only remove the save handler.
    ''' </summary>
    Public Property Action() As String
        Get
            Return f_action
        End Get
        Set(value As String)
            f_action = value
        End Set
    End Property


#Region "Create Model from ModelChooseWindow"
    ''' <summary>
    ''' Its signature matches an event handler so it can be attached to HideLoderAfterSave and run
    ''' once a requested save ends; direct callers pass a template path or Nothing.
    ''' </summary>
    Public Sub CreateNewModel(ByVal path As Object, ByVal e As EventArgs)

        Select Case Action
            Case "NewModel"
                EnableControls(True)

                If Not CurrentModel Is Nothing Then
                    Close(CurrentModel)
                End If

                ' The chooser's Closing handler copies a confirmed choice into rcbModel; with no
                ' model open by then, rcbModel_SelectionChanged opens it through OpenNewModel.
                Dim modelWindow As New Controls.EditorWindows.ModelChooseWindow()
                AddHandler modelWindow.Closing, AddressOf modelWindow_Close
                modelWindow.Left = Me.ActualWidth / 2
                modelWindow.Top = Me.ActualHeight / 2
                modelWindow.ShowDialog()

            Case "OpenNewModel"

                EnableControls(True)
                If Not CurrentModel Is Nothing Then
                    Close(CurrentModel)
                End If

                ' A template is loaded only when the model and the combine window are both gone.
                ' If it yields no model, the method returns before the handler removal and the
                ' Action reset at its end.
                If CurrentModel Is Nothing And CombineWnd Is Nothing Then
                    OpenTemplate(If(path, f_recentPath))
                    If CurrentModel Is Nothing Then
                        Exit Sub
                    End If
                    GlobalDrawingState.Model = CurrentModel
                    For Each face As ModelSide In CurrentModel.ModelSides
                        face.ImageSourseUpdate()
                    Next
                End If

                Cursor = Cursors.Arrow
                factory = New WindowActionFactoryCommand
                factory.Execute(New Core.CommandParameterObject("SelectNoneActionName", CurrentInstance))
                EnableControls(True)
                rtToolSettings.IsSelected = True

            Case "NewCombine"
                If Not CurrentModel Is Nothing Then
                    Close(CurrentModel)
                End If
                ' The combine window replaces all editor windows in the frame, its settings panel
                ' is shown and editing controls are then disabled.
                CombineWnd = New Controls.EditorWindows.CombineWindow()

                ContentFrame.Children.Clear()
                ContentFrame.Children.Add(CombineWnd)

                Dim currentAction As IAction = Nothing
                Dim actions() As IAction = Nothing

                actions = New IAction() {New MenuActions.AddUserControlIntoPanelAction(AddCombinePanelIntoAdditionalPanelActionParameter)}

                If Not actions Is Nothing Then
                    For Each currentAction In actions
                        currentAction.ExecuteAction()
                        currentAction = Nothing
                    Next
                End If
                rtCombine.IsSelected = True
                EnableControls(False)

            Case "CloseModel"
                EnableControls(False)
                If Not CurrentModel Is Nothing Then
                    Close(CurrentModel)
                End If

            Case "ExitModel"
                If Not CurrentModel Is Nothing Then
                    Close(CurrentModel)
                End If
                ' ExitModel saves the recent list itself, and Close then runs OnClosing again with
                ' no model open.
                _fileManager.SaveRecentFile(_mainViewModel.RecentList)
                MyBase.Close()

        End Select
        ' Removing the handler keeps a later save from running this step again; removing it when
        ' it was not attached has no effect.
        RemoveHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
        Action = String.Empty

    End Sub
    Public Sub modelWindow_Close(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Only a confirmed choice is copied; the resulting selection change drives the opening.
        If TryCast(sender, Controls.EditorWindows.ModelChooseWindow).DialogResult = True Then

            rcbModel.SelectedIndex = TryCast(sender, Controls.EditorWindows.ModelChooseWindow).rcbModel.SelectedIndex
        End If

    End Sub
    Private Sub NewBtn_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        ' ExistingModelSelected is cleared before the New flow. With no model open and the combine
        ' window closed or absent, the model chooser opens at once; a changed model is offered for
        ' saving first.
        ExistingModelSelected = False
        Action = "NewModel"

        If CurrentModel Is Nothing And CloseCombineWindow() Then
            CreateNewModel(Nothing, Nothing)
        ElseIf CurrentModel IsNot Nothing Then
            If CurrentModel.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    CreateNewModel(Nothing, Nothing)
                End If
            Else
                CreateNewModel(Nothing, Nothing)
            End If
        End If

    End Sub
    ''' <summary>
    ''' A save is written only when the model reports changes. With no path, Save As is used, so a
    ''' new model asks for a file name. Per-window change flags are cleared by the save only when
    ''' the project is written.
    ''' </summary>
    Public Sub SaveModel()
        ' The settings cached under the model type, or Nothing, go with the save. CurrentModel
        ' must not be Nothing here.
        Dim settings As Core.ViewModels.PreviewModel.ModelSettingsProperty = Nothing
        If PreviewDictionary.ModelSettingsDictionary.ContainsKey(CurrentModel.ModelType.ToString) Then

            settings = PreviewDictionary.ModelSettingsDictionary(CurrentModel.ModelType.ToString)
        End If
        If CurrentModel.IsChanged Then

            If Not CurrentModel.ModelPath Is Nothing Then
                _fileManager.SaveFile(CurrentInstance, settings)
            ElseIf Not _fileManager.SaveFileAs(CurrentInstance, Nothing, settings) Then
                ' Nothing is saved, so the step waiting for the save is dropped.
                RemoveHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no model open this does nothing; an unchanged model closes without a prompt.
    ''' </summary>
    Private Sub CloseBtn_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs)
        Action = "CloseModel"

        If Not CurrentModel Is Nothing Then
            If CurrentModel.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    CreateNewModel(Nothing, Nothing)
                End If
            Else
                CreateNewModel(Nothing, Nothing)
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Combine undo and redo act only while a combine window exists.
    ''' </summary>
    Private Sub rbBtnCmbUndo_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.ApplyAction(Controls.EditorWindows.CombineWindow.WorkMode.Undo, EventArgs.Empty)
        End If
    End Sub

    Private Sub rbBtnCmbRedo_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not CombineWnd Is Nothing Then
            CombineWnd.ApplyAction(Controls.EditorWindows.CombineWindow.WorkMode.Redo, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' The recent entry to open once the save asked for first has finished.
    ''' </summary>
    Private f_recentPath As String

    ''' <summary>
    ''' The chosen recent entry's text is passed on as the template path. The selection is cleared
    ''' at once, so the same entry can be chosen again.
    ''' </summary>
    Private Sub ListBox_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        ' Clearing the selection raises this again with nothing chosen.
        If e.AddedItems.Count = 0 Then Return
        CType(sender, ListBox).SelectedIndex = -1
        Action = "OpenNewModel"

        If CurrentModel Is Nothing And CloseCombineWindow() Then
            CreateNewModel(e.AddedItems(0).ToString(), Nothing)
        ElseIf Not CurrentModel Is Nothing Then
            If CurrentModel.IsChanged Then
                Dim res As MessageBoxResult = MessageBox.Show((String.Format("Save changes in ""{0}""?", CurrentModel.ModelTitle)), "Close", MessageBoxButton.YesNoCancel)
                If res = MessageBoxResult.Yes Then
                    ' The path is kept for after the save; CreateNewModel falls back to
                    ' f_recentPath when it receives no path.
                    f_recentPath = e.AddedItems(0).ToString()
                    AddHandler _fileManager.HideLoderAfterSave, AddressOf CreateNewModel
                    SaveModel()
                End If
                If res = MessageBoxResult.No Then
                    CreateNewModel(e.AddedItems(0).ToString(), Nothing)
                End If
            Else
                CreateNewModel(e.AddedItems(0).ToString(), Nothing)
            End If
        End If

    End Sub

    Private Sub rbtnHelpTopic_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each of these buttons passes a fixed web address to Process.Start, which hands it to the
        ' shell to open.
        System.Diagnostics.Process.Start("www.product-site.example/support/")

    End Sub

    Private Sub rbtnVisitWebsite_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start("www.product-site.example/")

    End Sub

    Private Sub rbtnMakeMoney_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start("www.product-site.example/affiliate/")

    End Sub

    Private Sub rbtnKey_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The key dialog opens modally in the centre of the screen.
        Dim dialog As New Controls.DialogWindows.KeyDialog()
        dialog.WindowStartupLocation = WindowStartupLocation.CenterScreen
        dialog.ShowDialog()
    End Sub

    Private Sub rbtnAbout_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The about dialog receives the current user's registered and DeLuxe flags.
        Dim dialog As New Controls.DialogWindows.AboutDialog(CurrentUser.RegisterVersion, CurrentUser.DeLuxeVersion)
        dialog.WindowStartupLocation = WindowStartupLocation.CenterScreen
        dialog.ShowDialog()
    End Sub

    Private Sub rbtnBuy_Pressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        System.Diagnostics.Process.Start("www.product-site.example/buy/")

    End Sub

    ''' <summary>
    ''' The edit and tool settings tabs and the save, save-as and close buttons are switched
    ''' together.
    ''' </summary>
    Private Sub EnableControls(ByVal active As Boolean)
        rtEdit.IsEnabled = active
        rtToolSettings.IsEnabled = active
        btnSave.IsEnabled = active
        btnSaveAs.IsEnabled = active
        btnClose.IsEnabled = active
    End Sub

    Private Sub rtToolSettings_GotFocus(sender As Object, e As RoutedEventArgs) Handles rtToolSettings.GotFocus

    End Sub

    Private Sub rtToolSettings_LostFocus(sender As Object, e As RoutedEventArgs) Handles rtToolSettings.LostFocus

    End Sub
End Class
