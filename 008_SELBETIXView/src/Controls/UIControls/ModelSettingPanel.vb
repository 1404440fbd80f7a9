Imports SELBETIX.Core
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.Actions.MenuActions
Imports SELBETIX.Core.Windows
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Namespace Controls.UIControls
Public Partial Class ModelSettingPanel
    Inherits UserControl
    Implements IModelSettingsPanel

#Region "Dependency properties"
    Public Shared ReadOnly ModelInfoListProperty As DependencyProperty

    ''' <summary>
    ''' ModelName dependancy property
    ''' </summary>
    Public Shared ReadOnly ModelNameProperty As DependencyProperty
    Public Shared ReadOnly WindowsContainerProperty As DependencyProperty
#End Region

    Private MyParent As Grid = Nothing
    Private sidePicker As TemplateSidePicker

    ''' <summary>
    ''' Constructor
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        GenerateTemplateControls()
        ' The parent is checked once, right after InitializeComponent; if the control has no Grid
        ' parent yet, MyParent stays Nothing and is passed on as PanelContainer.
        If TypeOf Me.Parent Is Grid Then
            MyParent = CType(Me.Parent, Grid)
        End If

    End Sub

    ''' <summary>
    ''' Registers the three dependency properties with Nothing defaults, so ModelInfoList stays
    ''' Nothing until InitializePanel assigns it.
    ''' </summary>
    Shared Sub New()
        SELBETIX.Core.Helper.AddDependencyProperty(Of List(Of ModelSide), ModelSettingPanel)(ModelInfoListProperty, "ModelInfoList", Nothing, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of String, ModelSettingPanel)(ModelNameProperty, "ModelName", Nothing, Nothing)
        SELBETIX.Core.Helper.AddDependencyProperty(Of Canvas, ModelSettingPanel)(WindowsContainerProperty, "WindowsContainer", Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Property for control to get known about himself 
    ''' coz Ipanel inerface realisation need allways be wide
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Windows.Markup.ValueSerializer(GetType(SELBETIX.Core.NullValueSerializer))> _
    Public ReadOnly Property CurrentInstance As ModelSettingPanel
        Get
            Return Me
        End Get
    End Property

    Public Property ModelInfoList() As List(Of ModelSide) Implements IModelSettingsPanel.ModelInfoList
        Get
            Return CType(GetValue(ModelInfoListProperty), List(Of ModelSide))
        End Get
        Protected Set(ByVal Value As List(Of ModelSide))
            SetValue(ModelInfoListProperty, Value)
        End Set
    End Property

    ''' <summary>
    ''' Preview subset of the sides. For BooksInBox only the first 3 + 2 × book count entries are
    ''' taken (2 books gives 7). ModelInfoList must hold at least that many, or Item throws. The
    ''' list is new, but the ModelSide objects are shared.
    ''' </summary>
    Public ReadOnly Property ModelSidesList() As List(Of ModelSide)
        Get
            Dim count As Integer = ModelInfoList.Count
            If CurrentModel.ModelName = "Model3D_BooksInBox" Then
                ' CInt on the Double spinner value rounds half to even before the side count is
                ' computed.
                count = CInt(3 + dudBooksCount.Value * 2)
            End If
            Dim resultList As New List(Of ModelSide)
            For i As Integer = 0 To count - 1
                resultList.Add(ModelInfoList.Item(i))
            Next
            Return resultList
        End Get
    End Property

    Private f_model As Model
    Public Property CurrentModel As Model
        Get
            Return f_model
        End Get
        Set(ByVal Value As Model)
            f_model = Value
            ' SpecialReport shows both the ring colour and the cover type. BookCover shows only
            ' the cover type. BooksInBox alone shows the book count.
            If (Value.ModelName = "Model3D_SpecialReport") Then
                Torus_Fill.Visibility = Visibility.Visible
            Else
                Torus_Fill.Visibility = Visibility.Collapsed
            End If
            If (Value.ModelName = "Model3D_BookCover") Or (Value.ModelName = "Model3D_SpecialReport") Then
                BookCover.Visibility = Visibility.Visible
            Else
                BookCover.Visibility = Visibility.Collapsed
            End If
            If (Value.ModelName = "Model3D_BooksInBox") Then
                PanelBooksCount.Visibility = Visibility.Visible
                ' Only BooksInBox models rebuild the side pickers when the book count changes.
                dudBooksCount.AddHandler(DomainUpDown.ValueChangedEvent, New RoutedEventHandler(AddressOf dudBooksCount_ValueChaned))
            Else
                PanelBooksCount.Visibility = Visibility.Collapsed
            End If
        End Set
    End Property

    Private f_user As UserSettings
    Public Property CurrentUser As UserSettings
        Get
            Return f_user
        End Get
        Set(ByVal Value As UserSettings)
            f_user = Value
        End Set
    End Property

    ''' <summary>
    ''' Parent container for windows current model 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WindowsContainer() As Canvas Implements IModelSettingsPanel.WindowsContainer
        Get
            Return CType(GetValue(WindowsContainerProperty), Canvas)
        End Get
        Set(ByVal Value As Canvas)
            SetValue(WindowsContainerProperty, Value)
        End Set
    End Property
    ''' <summary>
    ''' TemplateList
    ''' </summary>
    Public ReadOnly Property TemplateList() As UIElementCollection Implements IModelSettingsPanel.TemplateList
        Get
            Return templateSidesElementsList.Children()
        End Get
    End Property
    ''' <summary>
    ''' Constructor for ModelSettingPanel
    ''' </summary>
    ''' <param name="model">Model to init</param>
    ''' <param name="window">window to note in menu</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal model As Model, ByVal window As Canvas)
        ' This call is required by the designer.
        InitializeComponent()
        ' CurrentModel must be set first, because InitializePanel and GenerateTemplateControls
        ' read CurrentModel.ModelName.
        CurrentModel = model
        InitializePanel(CurrentModel.ModelSides, window)
    End Sub

    ''' <summary>Generate controls for model's sides
    ''' Used in initialisation process
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GenerateTemplateControls()
        ' With the parameterless constructor, ModelInfoList is still Nothing, so nothing is
        ' generated. Pickers are appended, never replaced, so callers that regenerate must clear
        ' the children first.
        If (Not ModelInfoList Is Nothing) Then
            Dim count As Integer = ModelInfoList.Count
            If CurrentModel.ModelName = "Model3D_BooksInBox" Then
                count = CInt(3 + dudBooksCount.Value * 2)
            End If
            For i As Integer = 0 To count - 1
                sidePicker = New TemplateSidePicker(ModelInfoList.Item(i))
                ' Every generated side needs a non-null WindowLink; its canvas is rendered to PNG
                ' so the picker shows the side's current content.
                ModelInfoList.Item(i).PreviewImageSource = SELBETIX.Core.Helper.ToPngImageSource(ModelInfoList.Item(i).WindowLink.DrawCanvas)
                sidePicker.DataContext = ModelInfoList.Item(i)
                sidePicker.UpdateLayout()
                ' Only pickers after the first get a 5-pixel top gap.
                If templateSidesElementsList.Children.Count > 0 Then
                    sidePicker.Margin = New Thickness(0, 5, 0, 0)
                End If
                templateSidesElementsList.Children.Add(sidePicker)
            Next
        End If
    End Sub

    Public Event TemplateSelected As EventHandler

    ''' <summary>
    ''' sidePicker holds only the most recently generated picker, so only that one is re-laid out
    ''' here.
    ''' </summary>
    Public Sub sidePicker_DropDownOpened(ByVal sender As Object, ByVal e As System.EventArgs)
        sidePicker.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Part of imodel setting panel interface
    ''' </summary>
    ''' <param name="editWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateModelSettings(ByVal editWindow As EditorWindowUIControl) As Object Implements IModelSettingsPanel.UpdateModelSettings
        ' A closed editor window is detached from every side that linked to it. Clearing the link
        ' and both previews makes that side empty again, and the pickers are then re-laid out.
        WindowsContainer.Children.Remove(editWindow)
        If ModelInfoList IsNot Nothing Then
            For Each tempSide In ModelInfoList
                If (Not tempSide.WindowLink Is Nothing) AndAlso _
                 tempSide.WindowLink.Equals(editWindow) Then
                    tempSide.WindowLink = Nothing
                    tempSide.PreviewImage = Nothing
                    tempSide.PreviewImageSource = Nothing
                End If
            Next
            For Each templateSide As TemplateSidePicker In templateSidesElementsList.Children
                templateSide.UpdateLayout()
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Part of IModelSetting interface
    ''' For update model parameters
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UpdateModelSettingActionParameter() As ActionState(Of ModelSidesSettings) _
        Implements IModelSettingsPanel.UpdateModelSettingActionParameter
        Get
            Dim parameterToReturn As New ActionState(Of ModelSidesSettings)
            parameterToReturn.State.ModelName = CurrentModel.ModelName
            ' Passes the full side list, unlike the preview parameter, which uses the
            ' BooksInBox-trimmed ModelSidesList.
            parameterToReturn.State.ModelSides = ModelInfoList
            parameterToReturn.State.UserPanel = Me
            parameterToReturn.State.PanelContainer = MyParent
            Return parameterToReturn
        End Get
    End Property

    Public ReadOnly Property PreviewModelSettingActionParameter() As ActionState(Of ModelSidesSettings) _
        Implements IModelSettingsPanel.PreviewModelSettingActionParameter
        Get
            Dim parameterToReturn As New ActionState(Of ModelSidesSettings)
            parameterToReturn.State.ModelName = CurrentModel.ModelName
            parameterToReturn.State.ModelSides = ModelSidesList
            parameterToReturn.State.UserPanel = Me
            parameterToReturn.State.PanelContainer = MyParent

            ' Reading this property has side effects: it refreshes every side image, builds a
            ' preview and blocks on a modal window until the user closes it.
            Dim tempWindow = New PreviewWindow()
            For Each temp In ModelInfoList
                temp.ImageSourseUpdate()
            Next
            If (Not CurrentModel Is Nothing) Then
                ' The first side must have a WindowLink; marking it changed comes before
                ' GeneratePreview so the preview picks up fresh content.
                CurrentModel.ModelSides(0).WindowLink.IsChanged = True
                tempWindow.GeneratePreview(CurrentModel.ModelType, ModelSidesList, Hardcover.IsChecked)
                ' The watermark is removed only after the preview has been generated.
                CurrentModel.DeleteWatermarker()
            End If
            tempWindow.ShowDialog()
            Return parameterToReturn
        End Get
    End Property

    ''' <summary>
    ''' Part of IModelSetting interface
    ''' initialize panel with list of windows
    ''' </summary>
    ''' <param name="mInfoList">list of windows</param>
    ''' <remarks></remarks>
    Public Sub InitializePanel(ByVal mInfoList As List(Of ModelSide), ByVal window As Canvas) Implements IModelSettingsPanel.InitializePanel
        ' The list and container are stored before the pickers are generated, because generation
        ' reads ModelInfoList.
        ModelInfoList = mInfoList
        WindowsContainer = window
        InitializePanel()
        Dim hasTorusSide = False
        ' For SpecialReport, every side named "Torus" takes the model's ring colour.
        If CurrentModel.ModelName = "Model3D_SpecialReport" Then
            For Each tempSide In ModelInfoList
                If tempSide.SideName = "Torus" Then
                    hasTorusSide = True
                    tempSide.TorusColor = CurrentModel.TorusColor
                End If
            Next
            If (Not hasTorusSide) Then
                ' If no such side exists, one is added. It is added after the pickers were
                ' generated, so it gets no picker; its colour comes from clpkrBackground.
                ModelInfoList.Add(New ModelSide(CurrentModel.TorusColor))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Part of IModelSetting interface
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitializePanel() Implements IModelSettingsPanel.InitializePanel
        GenerateTemplateControls()
    End Sub

    ''' <summary>
    ''' Color Picker Event
    ''' </summary>
    ''' <param name="c"></param>
    ''' <remarks></remarks>
    Private Sub clpkrBackground_SelectColorChanged(ByVal c As System.Windows.Media.Color)
        ' Applies the picked colour to every side named "Torus"; other sides are unaffected.
        For Each tempSide In ModelInfoList
            If tempSide.SideName = "Torus" Then
                tempSide.TorusColor = c
            End If
        Next
    End Sub

    Public Function Update() As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' Update all windows on preview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub previewButton_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' Lays out each side window on mouse down so the canvases are current when mouse up builds
        ' the preview. The Special Report's added Torus side has no window and is skipped.
        For Each tempSide In ModelInfoList
            If tempSide.WindowLink IsNot Nothing Then tempSide.WindowLink.UpdateLayout()
        Next
    End Sub
    ''' <summary>
    ''' Invoke preview action execution
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub previewButton_MouseLeftButtonUp(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
        ' The router captures each side's image (with the watermark when unregistered) and then
        ' builds the action; building it reads PreviewModelSettingActionParameter, so the modal
        ' preview is shown and closed before ExecuteAction runs.
        Dim factory As New WindowActionFactoryCommand
        factory.Execute(New CommandParameterObject("PreviewModelSettingsViewAction", Me))
    End Sub

    ''' <summary>
    ''' dudBooksCount ValueChanged Event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub dudBooksCount_ValueChaned(ByVal sender As Object, ByVal e As RoutedPropertyChangedEventArgs(Of Double))
        ' Cleared first because GenerateTemplateControls only appends pickers.
        templateSidesElementsList.Children.Clear()
        GenerateTemplateControls()
        Dim target As UIElement = Me
        ' Walks up the visual tree on the assumption that this panel is hosted inside a
        ' MainWindow.
        While Not TypeOf (target) Is MainWindow
            ' If the Target is going to be Nothing ... Crash!
            target = VisualTreeHelper.GetParent(target)
        End While

        TryCast(target, MainWindow).ChangeBooksCount(CInt(dudBooksCount.Value))
    End Sub

End Class
End Namespace
