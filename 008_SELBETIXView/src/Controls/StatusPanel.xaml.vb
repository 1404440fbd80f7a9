' Keeps a status panel in step with the shared GlobalDrawingState. Colors, border size and font
' settings are copied into the panel's controls when it is built, and again whenever that state
' raises DrawingStateChanged. When the cursor tool is active and a canvas exists, the same refresh
' also looks at the first selected graphic on that canvas. It then runs an action that places a
' matching text, brush, pen or shape panel into the main window's additional panel.
' GlobalDrawingState must already hold usable values before the constructor runs, because the
' first refresh happens there.
Imports SELBETIX.Core

Namespace Controls
''' <summary>
''' Interaction logic for StatusPanel.xaml
''' </summary>
Partial Public Class StatusPanel
    Public Sub New()

        ' InitializeComponent() aufrufen. It is required for designer support.
        Me.InitializeComponent()

        ' Initialisierungen nach dem InitializeComponent()-Aufruf hinzufügen
        'set values for the statuspanel
        SetStateValuesToControls()

        ' After each raised DrawingStateChanged the handler below runs the full refresh again,
        ' including the panel logic that depends on the selection.
        AddHandler GlobalDrawingState.DrawingStateChanged, AddressOf GlobalDrawingState_DrawingStateChanged
        AddHandler GlobalDrawingState.DrawingStateChanged, AddressOf GlobalDrawingState_DrawingStateChanged
    End Sub

    ''' <summary>
    ''' Reads every displayed value straight from GlobalDrawingState rather than from any event
    ''' data, so it can be called at any time and simply overwrites what the controls showed.
    ''' SizeViewConverter turns the size values into display text. The font sample's size comes from
    ''' FontViewSizeConverter applied to the font itself.
    ''' </summary>
    Public Sub SetStateValuesToControls()

        'set background color
        bgColor.Color = GlobalDrawingState.BackgroundColor

        'set border color
        borderColorValue.Color = GlobalDrawingState.BorderColor

        'set border size
        borderSize.Text = New SizeViewConverter().Convert(GlobalDrawingState.BorderThickness, borderSize.Text.GetType, Nothing, Globalization.CultureInfo.CurrentCulture)

        'set font color
        fontColorValue.Color = GlobalDrawingState.FontColor

        'set font type
        fontType.FontFamily = GlobalDrawingState.Font

        'set font size
        fontSize.Text = New SizeViewConverter().Convert(GlobalDrawingState.FontSize, fontSize.Text.GetType, Nothing, Globalization.CultureInfo.CurrentCulture)

        'set font size
        fontType.FontSize = New FontViewSizeConverter().Convert(GlobalDrawingState.Font, fontType.FontSize.GetType, Nothing, Globalization.CultureInfo.CurrentCulture)


        'add shape specific panels to additional panel
        'add the content of the panel by adding an action
        If GlobalDrawingState.ToolType = DrawingGenerals.ToolTypes.Cursor AndAlso GlobalDrawingState.CurrentCanvas IsNot Nothing Then
            Dim actionToExecute As IAction = Nothing


            ' Stays Nothing unless one of the type checks below matches. Only the first item of
            ' the selection decides; an empty selection gives Nothing from FirstOrDefault, every
            ' TypeOf test on Nothing is False, and so no panel action runs.
            Dim addActionArray() As IAction = Nothing

            'get selected graphicbase
            Dim selectedList As List(Of DrawToolsLib.GraphicsBase) = DrawToolsLib.HelperFunctions.GetSelectedGraphicCollection(GlobalDrawingState.CurrentCanvas)

            'check if a GraphicsText is selected
            If TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsText Then
                ' CurrentMain must be a MainWindow here, or the CType conversion throws; the
                ' action receives that window's ready-made parameter for the text panel.
                addActionArray = New IAction() {New SELBETIX.Core.Actions.MenuActions.AddUserControlIntoPanelAction(CType(GlobalDrawingState.CurrentMain, MainWindow).AddTextPanelIntoAdditionalPanelActionParameter)}
            End If

            'check if a GraphicsBrush is selected
            If TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsBrush Then
                addActionArray = New IAction() {New SELBETIX.Core.Actions.MenuActions.AddUserControlIntoPanelAction(CType(GlobalDrawingState.CurrentMain, MainWindow).AddBrushPanelIntoAdditionalPanelActionParameter)}
            End If

            'check if a GraphicsPolyLine is selected
            If TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsPolyLine Then
                addActionArray = New IAction() {New SELBETIX.Core.Actions.MenuActions.AddUserControlIntoPanelAction(CType(GlobalDrawingState.CurrentMain, MainWindow).AddPenPanelIntoAdditionalPanelActionParameter)}
            End If

            'check if a graphicselement is selected
            If TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsEllipse OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsPolygon OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsRectangle OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsLine OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsArrow OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsCheckMark OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsRoundedSquare OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsStar OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsNoSign OrElse _
                TypeOf selectedList.FirstOrDefault Is DrawToolsLib.GraphicsRegistrationTarget OrElse _
                TypeOf selectedList.FirstOrDefault Is SELBETIX.Core.AdditionalShapes.Shapes.ThumbTaskAdditionalShape Then
                ' All the plain shape types, plus ThumbTaskAdditionalShape, share the one shape
                ' panel.
                addActionArray = New IAction() {New SELBETIX.Core.Actions.MenuActions.AddUserControlIntoPanelAction(CType(GlobalDrawingState.CurrentMain, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter)}
            End If

            'execute all actions
            If addActionArray IsNot Nothing Then
                ' The array holds a single action, taken from the last check that matched, and it
                ' is run once.
                For Each actionToExecute In addActionArray
                    actionToExecute.ExecuteAction()
                    actionToExecute = Nothing
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignores sender and event data and rebuilds the whole panel from the shared state.
    ''' </summary>
    Public Sub GlobalDrawingState_DrawingStateChanged(ByVal sender As Object, ByVal e As DrawingStateChangedEventArgs)
        SetStateValuesToControls()
    End Sub

End Class
End Namespace
