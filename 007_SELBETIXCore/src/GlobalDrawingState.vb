' Holds the drawing program's shared tool state in one module: the active tool and shape type,
' colours, line widths, font settings, transforms, buffers and the Text, Shape, Pen, Gradient and
' Combine models. Sub New fills in the defaults and subscribes to the models' change and move
' events. An edit in a model therefore flows through the handlers into this module's property
' setters. Most setters raise DrawingStateChanged through OnDrawingStateChanged when the value
' really changes, and many also record it in a hashtable read by GetPropertyValue. The colour and
' width setters hand the value back to whichever model the current ToolType selects. ChangeTool
' works the other way, loading a drawn object into the models while IsReadingTool is set.
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports DrawToolsLib
Imports SELBETIX.Core.Text
Imports SELBETIX.Core.DrawingGenerals
Imports System.Collections.ObjectModel
Imports System.Reflection

Public Module GlobalDrawingState

#Region "Public members"

#Region "Combine Model"

    ''' <summary>
    ''' toolModel_Move raises Move and leaves the drag delta in MoveTo. The combine-model methods
    ''' below raise ChangeCombineSelectedModel, ApplyCombineModelAction and ChangeCombineModelList.
    ''' Each is raised with Nothing as sender except ApplyCombineModelAction, which forwards the
    ''' sender it received.
    ''' </summary>
    Public Event Move As EventHandler
    Public Event SelectedChanged As EventHandler
    Public Event ChangeCombineSelectedModel As EventHandler
    Public Event ApplyCombineModelAction As EventHandler
    Public Event ChangeCombineModelList As EventHandler

    ''' <summary>
    ''' DefaultFontFamily and the constructor's starting Font are both built from this name, as
    ''' separate FontFamily instances.
    ''' </summary>
    Friend Const DefaultFontFamilyName As String = "Arial"
    Friend DefaultFontFamily As System.Windows.Media.FontFamily = New FontFamily(DefaultFontFamilyName)

    ''' <summary>
    ''' Runs once, before the module is first used, after the field initializers below (including
    ''' the tool model instances) have run. The models get their defaults before the AddHandler
    ''' lines, so those assignments never reach this module's handlers. If the handlers were
    ''' attached first, a model raising ChangeValue would call setters that index f_propertiesData,
    ''' which is only created further down.
    ''' </summary>
    Sub New()
        f_ToolType = ToolTypes.None
        f_ShapeType = ShapeTypes.None
        f_BorderColor = Colors.Red
        f_BorderThickness = 1.0
        f_backgroundColor = Colors.White
        f_ForegroundColor = Colors.Black
        ' The starting BrushType is a solid brush of the starting background colour, white.
        f_brushType = New SolidColorBrush(f_backgroundColor)
        f_FontColor = Colors.Black
        f_brushEffect = BrushEffects.Brighten
        f_pensilShapeTip = PensilShapeTips.Point
        ' Pen colour is kept in PenModel.BackgroundColor and starts as the red border colour; the
        ' gradient runs from that red to the white background.
        PenModel.BorderThickness = f_BorderThickness
        PenModel.BackgroundColor = f_BorderColor
        GradientModel.StartColor = f_BorderColor
        GradientModel.EndColor = f_backgroundColor
        ShapeModel.BorderThickness = f_BorderThickness
        ShapeModel.BackgroundColor = f_backgroundColor
        ShapeModel.BorderColor = f_BorderColor
        f_FontStyle = FontStyles.Normal
        f_FontWeight = FontWeights.Regular
        f_FontStretch = FontStretches.Normal
        f_Font = New System.Windows.Media.FontFamily(DefaultFontFamilyName)
        f_FontSize = 12.0F
        TextModel.FontSize = f_FontSize
        TextModel.Font = f_Font
        ' The text model's foreground starts red from f_BorderColor, while f_FontColor and
        ' f_ForegroundColor start black.
        TextModel.ForegroundColor = f_BorderColor
        TextModel.BackgroundColor = f_backgroundColor
        TextModel.Bold = False
        TextModel.Italic = False
        TextModel.Underline = False
        AddHandler TextModel.ChangeValue, AddressOf textModel_ChnageValue
        AddHandler TextModel.Move, AddressOf toolModel_Move
        AddHandler ShapeModel.Move, AddressOf toolModel_Move
        AddHandler PenModel.ChangeValue, AddressOf penModel_ChangeValue
        AddHandler ShapeModel.ChangeValue, AddressOf shapeModel_ChangeValue
        AddHandler GradientModel.ChangeValue, AddressOf gradientModel_ChangeValue
        AddHandler CombineModelSettings.ApplyContextMenuActionEvent, AddressOf ApplyContextMenuAction
        ' These fields are set directly, not through their setters. No DrawingStateChanged fires,
        ' and the hashtable stays empty until each property is first assigned through its setter.
        f_propertiesData = New Hashtable
        f_Model = New Model("None")
        f_WindowCounter = 0
        f_RotateAngle = 0
        ' Both flips start at 1 rather than the Integer default of 0.
        f_FlipHoriz = 1
        f_FlipVert = 1
        f_FontDecorations = New FontDecorations()
    End Sub

#Region "For IsCurrentlyDrawing property"

    Public Property [CurrentMain]() As Object
        Get
            Return _currentmain
        End Get
        Set(ByVal value As Object)
            _currentmain = value
        End Set
    End Property

    Private _currentmain As Object


    ''' <summary>
    ''' Starts Collapsed; like CurrentMain and CurrentCanvas this is plain storage with no change
    ''' event and no hashtable entry.
    ''' </summary>
    Public Property [CDorDVDCircleVisibility]() As Visibility
        Get
            Return _cdordvdcirclevisibility
        End Get
        Set(ByVal value As Visibility)
            _cdordvdcirclevisibility = value
        End Set
    End Property

    Private _cdordvdcirclevisibility As Visibility = Visibility.Collapsed

    Public Property [CurrentCanvas]() As DrawingCanvas
        Get
            Return _currentcanvas
        End Get
        Set(ByVal value As DrawingCanvas)
            _currentcanvas = value
        End Set
    End Property

    Private _currentcanvas As DrawingCanvas

#End Region 'For IsCurrentlyDrawing property

    ''' <summary>
    ''' True while ChangeTool or the window focus action reads a drawn object, or the brush panel
    ''' sets the brush's starting width: the state's changes then reach the canvases but not their
    ''' selected objects.
    ''' </summary>
    Public Property IsReadingTool As Boolean
        Get
            Return f_isReadingTool
        End Get
        Set(ByVal value As Boolean)
            f_isReadingTool = value
        End Set
    End Property

    ''' <summary>
    ''' Friend, so code elsewhere in the assembly can read and set the flag directly as well as
    ''' through IsReadingTool.
    ''' </summary>
    Friend f_isReadingTool As Boolean

    ''' <summary>
    ''' Copies the settings of a drawing object into the tool models so that the tool settings match
    ''' it. Widths go into the model of the object's kind, whose change handler hands them to the
    ''' state with the model's other values.
    ''' </summary>
    Public Sub ChangeTool(ByVal NewTool As GraphicsBase)
        ' The flag is held for the whole method, and the Finally clears it even when a parse below
        ' throws, so a failed read never leaves it on.
        f_isReadingTool = True
        Try
        ' The type tests are separate If blocks rather than ElseIf, so an object matching more
        ' than one kind updates every matching model. Nothing matches none of them, and the method
        ' then only toggles the flag.
        If TypeOf NewTool Is GraphicsText Then
            Dim tool As GraphicsText = TryCast(NewTool, GraphicsText)
            ' The size passes through its text form, and Integer.Parse accepts only whole-number
            ' text. If TextFontSize's text carries a fraction, such as "12.5", this throws before
            ' any other TextModel value is copied.
            TextModel.FontSize = Integer.Parse(tool.TextFontSize.ToString())
            TextModel.Font = New System.Windows.Media.FontFamily(tool.TextFontFamilyName)
            ' Unset first, so taking over the new text's corner moves nothing (see toolModel_Move).
            f_Position = New Point(0, 0)
            TextModel.XPositon = tool.Left
            TextModel.YPositon = tool.Top
            ' Position ends at the text's Left and Top, the base from which toolModel_Move
            ' measures the next drag.
            f_Position.X = tool.Left
            f_Position.Y = tool.Top
            ' Only the exact Bold weight and Italic style count, so a weight such as SemiBold
            ' reads as not bold.
            TextModel.Bold = tool.TextFontWeight = FontWeights.Bold
            TextModel.Italic = tool.TextFontStyle = FontStyles.Italic
            TextModel.StrokeColor = tool.StrokeColor
            TextModel.StrokeThickness = tool.StrokeThickness
            ' Rebuilt channel by channel from A, R, G and B into a Color value.
            TextModel.ForegroundColor = Color.FromArgb(tool.ObjectColor.A, tool.ObjectColor.R, tool.ObjectColor.G, tool.ObjectColor.B)
            TextModel.BackgroundColor = Color.FromArgb(tool.ObjectFillColor.A, tool.ObjectFillColor.R, tool.ObjectFillColor.G, tool.ObjectFillColor.B)
            ' Goes through the setters, so FontStyle and FontWeight events fire here. Set after
            ' TextModel, whose handler knows only bold and italic.
            FontStyle = tool.TextFontStyle
            FontWeight = tool.TextFontWeight
        End If

        ' Brush and polyline objects both load into PenModel, width first and then colour from
        ' ObjectColor; their fill colour is not read.
        If TypeOf NewTool Is GraphicsBrush Then

            Dim tool As GraphicsBrush = TryCast(NewTool, GraphicsBrush)

            PenModel.BorderThickness = tool.LineWidth

            PenModel.BackgroundColor = Color.FromArgb(tool.ObjectColor.A, tool.ObjectColor.R, tool.ObjectColor.G, tool.ObjectColor.B)
        End If

        If TypeOf NewTool Is GraphicsPolyLine Then
            Dim tool As GraphicsPolyLine = TryCast(NewTool, GraphicsPolyLine)
            PenModel.BorderThickness = tool.LineWidth

            PenModel.BackgroundColor = Color.FromArgb(tool.ObjectColor.A, tool.ObjectColor.R, tool.ObjectColor.G, tool.ObjectColor.B)
        End If
        ' TryCast to the parameter's own type returns the same reference, so tool1 is NewTool. The
        ' test below picks the shape kinds whose width, border and fill go into ShapeModel.
        Dim tool1 As GraphicsBase = TryCast(NewTool, GraphicsBase)
        ' A new shape kind must be named here to be read, and its tool must also be named in the
        ' ToolType lists of the BorderColor, BorderThickness and BackgroundColor setters for its
        ' settings to be routed to ShapeModel.
        If TypeOf tool1 Is GraphicsEllipse OrElse TypeOf tool1 Is GraphicsPolygon OrElse TypeOf tool1 Is GraphicsLine OrElse TypeOf tool1 Is GraphicsRectangle OrElse TypeOf tool1 Is GraphicsArrow OrElse TypeOf tool1 Is GraphicsCheckMark OrElse TypeOf tool1 Is GraphicsRoundedSquare OrElse TypeOf tool1 Is GraphicsStar OrElse TypeOf tool1 Is GraphicsNoSign OrElse TypeOf tool1 Is GraphicsRegistrationTarget OrElse TypeOf tool1 Is AdditionalShapes.Shapes.ThumbTaskAdditionalShape Then
            ShapeModel.BorderThickness = tool1.LineWidth

            ShapeModel.BorderColor = Color.FromArgb(tool1.ObjectColor.A, tool1.ObjectColor.R, tool1.ObjectColor.G, tool1.ObjectColor.B)
            ShapeModel.BackgroundColor = Color.FromArgb(tool1.ObjectFillColor.A, tool1.ObjectFillColor.R, tool1.ObjectFillColor.G, tool1.ObjectFillColor.B)
            If TypeOf tool1 Is GraphicsRectangleBase Then
                ' Takes over the shape's corner as the text branch does, so later Move deltas start there.
                Dim shape As GraphicsRectangleBase = TryCast(tool1, GraphicsRectangleBase)
                f_Position = New Point(0, 0)
                ' Math.Round gives a whole number and rounds halves to even by default: Left 10.6
                ' gives 11, and Left 10.5 gives 10.
                ShapeModel.XPositon = Math.Round(shape.Left)
                ShapeModel.YPositon = Math.Round(shape.Top)
                ' Built from the rounded model values rather than shape.Left, so Position and the
                ' model agree exactly and the first Move delta carries no fractional remainder.
                f_Position = New Point(ShapeModel.XPositon, ShapeModel.YPositon)
            End If
        End If
        Finally
            f_isReadingTool = False
        End Try
    End Sub

    ''' <summary>
    ''' Turns a text or shape model's absolute position into a drag delta. Example: Position (10, 20) and the
    ''' model at (15, 18) give MoveTo (5, -2).
    ''' </summary>
    Public Sub toolModel_Move(ByVal sender As Object, ByVal e As EventArgs)
        ' (0, 0) serves as the unset marker. While Position holds it, model moves raise nothing
        ' and Position is not updated, so tracking resumes only when ChangeTool or the Position
        ' setter gives it another value. A model moved exactly to the origin ends tracking the
        ' same way.
        If Position <> New Point(0, 0) Then
            Dim local_toolmodel As ToolModel = TryCast(sender, ToolModel)

            MoveTo = New Point(local_toolmodel.XPositon - Position.X, local_toolmodel.YPositon - Position.Y)
            ' A zero delta raises nothing, but Position is still rewritten below.
            If MoveTo <> New Point(0, 0) Then
                RaiseEvent Move(Nothing, System.EventArgs.Empty)
            End If

            ' Updated after the event, so the next delta is measured from here: moving on from
            ' (15, 18) to (20, 18) gives MoveTo (5, 0).
            Position = New Point(local_toolmodel.XPositon, local_toolmodel.YPositon)
        End If
    End Sub

    ''' <summary>
    ''' Copies every TextModel value into the state through the setters, each of which raises
    ''' DrawingStateChanged only for a changed value. The FontSize, Font, BorderColor and
    ''' BackgroundColor setters skip writing back to TextModel when it already holds the value.
    ''' </summary>
    Public Sub textModel_ChnageValue(ByVal sender As Object, ByVal e As EventArgs)
        ' Going through text turns whatever numeric type TextModel uses for its size into a
        ' Single.
        FontSize = Single.Parse(TextModel.FontSize.ToString())
        [Font] = TextModel.Font
        ' The text colour is carried in BorderColor, which hands it back to
        ' TextModel.ForegroundColor only while ToolType is Text.
        BorderColor = TextModel.ForegroundColor
        BackgroundColor = TextModel.BackgroundColor
        ' Weight and style collapse to Bold or Regular and Italic or Normal. Any other weight or
        ' style set through the FontWeight or FontStyle setters is replaced on TextModel's next
        ' change.
        If TextModel.Bold Then
            FontWeight = FontWeights.Bold
        Else
            FontWeight = FontWeights.Regular
        End If
        If TextModel.Italic Then
            FontStyle = FontStyles.Italic
        Else
            FontStyle = FontStyles.Normal
        End If
        ' Stroke colour and width have no model write-back; their setters only store and report.
        StrokeColor = TextModel.StrokeColor
        StrokeThickness = TextModel.StrokeThickness
    End Sub

    Public Sub penModel_ChangeValue(ByVal sender As Object, ByVal e As EventArgs)
        ' The width lands wherever the current ToolType sends it: PenBorderThickness under Pen,
        ' BrushBorderThickness under Brush.
        BorderThickness = PenModel.BorderThickness
        ' PenModel keeps its stroke colour in BackgroundColor, which maps to the state's
        ' BorderColor.
        BorderColor = PenModel.BackgroundColor
    End Sub

    Public Sub CM_ChangeSelected()
        ' Holds no selection itself; it only raises ChangeCombineSelectedModel with no sender.
        RaiseEvent ChangeCombineSelectedModel(Nothing, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Wired in Sub New to CombineModelSettings.ApplyContextMenuActionEvent. It keeps the original
    ''' sender but replaces the event arguments with EventArgs.Empty.
    ''' </summary>
    Public Sub ApplyContextMenuAction(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ApplyCombineModelAction(sender, System.EventArgs.Empty)
    End Sub

    Public Sub gradientModel_ChangeValue(ByVal sender As Object, ByVal e As EventArgs)
        ' Takes the gradient model's ResultBrush as the current BrushType; the BrushType setter
        ' reports it only when it differs from the previous brush.
        BrushType = GradientModel.ResultBrush
    End Sub

    Public Sub shapeModel_ChangeValue(ByVal sender As Object, ByVal e As EventArgs)
        ' All three go through the setters, which write back to ShapeModel only under a shape
        ' ToolType and only when the value differs.
        BorderThickness = ShapeModel.BorderThickness
        BorderColor = ShapeModel.BorderColor
        BackgroundColor = ShapeModel.BackgroundColor
    End Sub


    Public Sub DeleteCombineModel()
        ' The selection is read from a copy, because removing items from ModelsList while
        ' enumerating ModelsList itself would throw an InvalidOperationException.
        Dim simpleModels = New ObservableCollection(Of CombineModelInstance)(CombineModelSettings.ModelsList)
        ' Raised before any removal, so listeners still see the selected models in ModelsList. It
        ' fires even when nothing is selected.
        RaiseEvent ChangeCombineModelList(Nothing, System.EventArgs.Empty)
        For Each model As CombineModelInstance In simpleModels
            If model.IsSelected Then
                ' Each selected instance met in the copy is removed from the live list once.
                CombineModelSettings.ModelsList.Remove(model)
            End If
        Next
    End Sub

#End Region 'Combine Model

#Region "Properties"

    ''' <summary>
    ''' WindowCounter
    ''' </summary>
    Public Property [WindowCounter]() As Integer
        Get
            Return f_WindowCounter
        End Get
        Set(ByVal value As Integer)
            Dim oldValue As Integer = f_WindowCounter
            f_WindowCounter = value
            ' Recorded under its key so GetPropertyValue can return it; the event below fires only
            ' when the count actually changes.
            f_propertiesData(DrawingStatePropertiesNames.WindowCounter) = value
            OnDrawingStateChanged("WindowCounter", oldValue, value)
        End Set
    End Property

    ''' <summary>
    ''' BufferModel
    ''' </summary>
    Public Property [BufferModel]() As List(Of CombineModelInstance)
        Get
            ' Plain storage with no change event or hashtable entry; the setter replaces the list
            ' reference.
            Return f_BufferModel
        End Get
        Set(ByVal value As List(Of CombineModelInstance))
            f_BufferModel = value
        End Set
    End Property


    ''' <summary>
    ''' GraphsBuffer
    ''' </summary>
    Private ReadOnly Property [GraphsBuffer]() As List(Of PropertiesGraphicsBase)
        Get
            Return f_graphsBuffer
        End Get
    End Property

    ''' <summary>
    ''' Push "Buffer Graphs Elements" into stack
    ''' </summary>
    ''' <param name="graphs">Graphs list for storing. </param>
    ''' <remarks></remarks>
    Public Sub PushBufferGraphsElements(ByVal graphs As List(Of PropertiesGraphicsBase))
        ' An empty list is ignored and the previous buffer kept. A non-empty list is stored by
        ' reference, so later changes the caller makes to it show in what PopBufferGraphsElements
        ' returns.
        If graphs.Count > 0 Then
            Dim oldValue As List(Of PropertiesGraphicsBase) = f_graphsBuffer
            f_graphsBuffer = graphs
            f_propertiesData(DrawingStatePropertiesNames.GraphsBuffer) = graphs
            ' List equality is by reference, so pushing a different list instance always reports a
            ' change, even when it holds the same items.
            OnDrawingStateChanged("GraphsBuffer", oldValue, graphs)
        End If
    End Sub

    ''' <summary>
    ''' Take "Buffer Graphs Elements" from stack.
    ''' </summary>
    Public Function PopBufferGraphsElements() As List(Of PropertiesGraphicsBase)
        ' Returns the buffer without clearing it, so repeated calls give the same list until the
        ' next non-empty push. Before any push it is the empty list created with the field.
        Return f_graphsBuffer
    End Function
    
    ''' <summary>
    ''' ToolType
    ''' </summary>
    Public Property [ToolType]() As ToolTypes
        Get
            Return f_ToolType
        End Get
        Set(ByVal value As ToolTypes)

            Dim oldValue As ToolTypes = Helper.CloneObject(Of ToolTypes)(f_ToolType)
            ' The field is set before the width checks below, so the BorderThickness setter routes
            ' by the new tool.
            f_ToolType = value
            f_propertiesData(DrawingStatePropertiesNames.ToolType) = value

            ' Switching tools restores that tool's remembered width: under Pen, BorderThickness
            ' becomes PenBorderThickness (1 by default); under Brush, it becomes
            ' BrushBorderThickness (5 by default).
            If ToolType = ToolTypes.Pen Then
               BorderThickness =  PenBorderThickness
            End If
            If ToolType = ToolTypes.Brush Then
                BorderThickness = BrushBorderThickness
            End If
            ' Relies on the declared order of ToolTypes: every tool declared after GradientFill
            ' resets the width to 1.0, and the remaining tools keep the current width.
            If ToolType > ToolTypes.GradientFill Then
                BorderThickness = 1.0
            End If
            ' Raised last, so listeners get the BorderThickness change first, while ToolType
            ' already reads the new value.
            OnDrawingStateChanged("ToolType", oldValue, value)
        End Set
    End Property

    Private f_ToolType As ToolTypes

    ''' <summary>
    ''' ShapeType
    ''' </summary>
    Public Property [ShapeType]() As ShapeTypes
        Get
            Return f_ShapeType
        End Get
        Set(ByVal value As ShapeTypes)
            Dim oldValue As ShapeTypes = Helper.CloneObject(Of ShapeTypes)(f_ShapeType)
            f_ShapeType = value
            f_propertiesData(DrawingStatePropertiesNames.ShapeType) = value
            OnDrawingStateChanged("ShapeType", oldValue, value)
        End Set
    End Property

    Private f_ShapeType As ShapeTypes

    ''' <summary>
    ''' BorderColor
    ''' </summary>
    Public Property [BorderColor]() As Color
        Get
            Return f_BorderColor
        End Get
        Set(ByVal value As Color)
            ' The colour goes to the model of the active tool: PenModel under Brush and Pen,
            ' TextModel under Text, ShapeModel under the shape tools. Other tools update only the
            ' state. Each model write is skipped when the model already holds the value.
            Dim oldValue As Color = Helper.CloneObject(Of Color)(f_BorderColor)
            If ToolType = ToolTypes.Brush Then
                If PenModel.BackgroundColor <> value Then
                    PenModel.BackgroundColor = value
                End If
            End If
            If ToolType = ToolTypes.Text Then
                If TextModel.ForegroundColor <> value Then
                    TextModel.ForegroundColor = value
                End If
            End If
            If ToolType = ToolTypes.Pen Then
                If PenModel.BackgroundColor <> value Then
                    PenModel.BackgroundColor = value
                End If
            End If
            ' This list names twelve shape tools; the same twelve appear in the BorderThickness
            ' and BackgroundColor setters.
            If ToolType = ToolTypes.Shape_Circle OrElse ToolType = ToolTypes.Shape_Line OrElse ToolType = ToolTypes.Shape_Ellipse OrElse ToolType = ToolTypes.Shape_Polygon OrElse ToolType = ToolTypes.Shape_Rectangle OrElse ToolType = ToolTypes.Shape_Square OrElse ToolType = ToolTypes.Shape_Arrow OrElse ToolType = ToolTypes.Shape_CheckMark OrElse ToolType = ToolTypes.Shape_RoundedSquare OrElse ToolType = ToolTypes.Shape_Star OrElse ToolType = ToolTypes.Shape_NoSign OrElse ToolType = ToolTypes.Shape_RegistrationTarget Then
                If ShapeModel.BorderColor <> value Then
                    ShapeModel.BorderColor = value
                End If
            End If
            f_BorderColor = value
            f_propertiesData(DrawingStatePropertiesNames.BorderColor) = value
            OnDrawingStateChanged("BorderColor", oldValue, value)
        End Set
    End Property

    Private f_BorderColor As Color

    ''' <summary>
    ''' BorderThickness
    ''' </summary>
    Public Property [BorderThickness]() As Double
        Get
            Return f_BorderThickness
        End Get
        Set(ByVal value As Double)
            Dim oldValue As Double = Helper.CloneObject(Of Double)(f_BorderThickness)
            ' Where the width is stored depends on the active ToolType, not on who sets it. The
            ' Pen and Brush widths are always remembered, the shape width only when it differs
            ' from ShapeModel's. If a model raises ChangeValue on assignment, its handler writes
            ' the value back into this setter, and the inequality check then ends the round trip.
            If ToolType = ToolTypes.Pen Then
                If PenModel.BorderThickness <> value Then
                    PenModel.BorderThickness = value
                End If
                PenBorderThickness = value
            End If
            If ToolType = ToolTypes.Brush Then
                BrushBorderThickness = value
            End If

            If ToolType = ToolTypes.Shape_Circle OrElse ToolType = ToolTypes.Shape_Line OrElse ToolType = ToolTypes.Shape_Ellipse OrElse ToolType = ToolTypes.Shape_Polygon OrElse ToolType = ToolTypes.Shape_Rectangle OrElse ToolType = ToolTypes.Shape_Square OrElse ToolType = ToolTypes.Shape_Arrow OrElse ToolType = ToolTypes.Shape_CheckMark OrElse ToolType = ToolTypes.Shape_RoundedSquare OrElse ToolType = ToolTypes.Shape_Star OrElse ToolType = ToolTypes.Shape_NoSign OrElse ToolType = ToolTypes.Shape_RegistrationTarget Then
                If ShapeModel.BorderThickness <> value Then
                    ShapeModel.BorderThickness = value
                    ShapeBorderThickness = value
                End If
            End If
            ' Whatever the tool, f_BorderThickness takes the value. Under Pen a value of 3 also
            ' goes to PenModel and PenBorderThickness; under Brush a value of 8 goes only to
            ' BrushBorderThickness.
            f_BorderThickness = value
            f_propertiesData(DrawingStatePropertiesNames.BorderThickness) = value
            OnDrawingStateChanged("BorderThickness", oldValue, value)
        End Set
    End Property

    Private f_BorderThickness As Double
    ''' <summary>
    ''' PenBorderThickness
    ''' </summary>
    Public Property [PenBorderThickness]() As Double
        Get
            Return f_PenBorderThickness
        End Get
        Set(ByVal value As Double)
            Dim oldValue As Double = Helper.CloneObject(Of Double)(f_PenBorderThickness)
            f_PenBorderThickness = value
            f_propertiesData(DrawingStatePropertiesNames.PenBorderThickness) = value
            OnDrawingStateChanged("PenBorderThickness", oldValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Starting widths are Pen 1, Brush 5 and Shape 1; the ToolType setter reads the first two back
    ''' when their tool is chosen.
    ''' </summary>
    Private f_PenBorderThickness As Double = 1F

    ''' <summary>
    ''' Sides
    ''' </summary>
    Public Property [Sides]() As Integer
        Get
            Return f_Sides
        End Get
        Set(ByVal value As Integer)
            Dim oldSides As Integer = Helper.CloneObject(Of Integer)(f_Sides)
            f_Sides = value
            OnDrawingStateChanged("Sides", oldSides, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts at 5. It is never recorded in the hashtable, so GetPropertyValue cannot return it.
    ''' </summary>
    Private f_Sides As Integer = 5

    ''' <summary>
    ''' BrushEffects
    ''' </summary>
    Public Property [BrushEffect]() As BrushEffects
        Get
            Return f_brushEffect
        End Get
        Set(ByVal value As BrushEffects)
            Dim oldValue As BrushEffects = Helper.CloneObject(Of BrushEffects)(f_brushEffect)
            f_brushEffect = value
            OnDrawingStateChanged("BrushEffect", oldValue, value)
        End Set
    End Property

    Private f_brushEffect As BrushEffects

    ''' <summary>
    ''' Pensil shape
    ''' </summary>
    Public Property [PensilShapeTip]() As PensilShapeTips
        Get
            Return f_pensilShapeTip
        End Get
        Set(ByVal value As PensilShapeTips)
            Dim oldValue As PensilShapeTips = Helper.CloneObject(Of PensilShapeTips)(f_pensilShapeTip)
            f_pensilShapeTip = value
            OnDrawingStateChanged("PensilShapeTip", oldValue, value)
        End Set
    End Property

    Private f_pensilShapeTip As PensilShapeTips

    ''' <summary>
    ''' BrushBorderThickness - for brush effects, textures etc.
    ''' </summary>
    Public Property [BrushBorderThickness]() As Double
        Get
            Return f_BrushBorderThickness
        End Get
        Set(ByVal value As Double)
            Dim oldValue As Double = Helper.CloneObject(Of Double)(f_BrushBorderThickness)
            f_BrushBorderThickness = value
            f_propertiesData(DrawingStatePropertiesNames.BrushBorderThickness) = value
            OnDrawingStateChanged("BrushBorderThickness", oldValue, value)
        End Set
    End Property

    Private f_BrushBorderThickness As Double = 5F

    ''' <summary>
    ''' ShapeBorderThickness
    ''' </summary>
    Public Property [ShapeBorderThickness]() As Double
        Get
            Return f_ShapeBorderThickness
        End Get
        Set(ByVal value As Double)
            Dim oldValue As Double = Helper.CloneObject(Of Double)(f_ShapeBorderThickness)
            f_ShapeBorderThickness = value
            f_propertiesData(DrawingStatePropertiesNames.ShapeBorderThickness) = value
            OnDrawingStateChanged("ShapeBorderThickness", oldValue, value)
        End Set
    End Property

    Private f_ShapeBorderThickness As Double = 1F

    ''' <summary>
    ''' BackgroundColor
    ''' </summary>
    Public Property [BackgroundColor]() As Color
        Get
            Return f_backgroundColor
        End Get
        Set(ByVal value As Color)
            ' Routes to TextModel under Text and to ShapeModel under a shape tool; Pen and Brush
            ' keep no background in a model.
            Dim oldValue As Color = Helper.CloneObject(Of Color)(f_backgroundColor)
            If ToolType = ToolTypes.Text Then
                If TextModel.BackgroundColor <> value Then
                    TextModel.BackgroundColor = value
                End If
            End If
            If ToolType = ToolTypes.Shape_Circle OrElse ToolType = ToolTypes.Shape_Line OrElse ToolType = ToolTypes.Shape_Ellipse OrElse ToolType = ToolTypes.Shape_Polygon OrElse ToolType = ToolTypes.Shape_Rectangle OrElse ToolType = ToolTypes.Shape_Square OrElse ToolType = ToolTypes.Shape_Arrow OrElse ToolType = ToolTypes.Shape_CheckMark OrElse ToolType = ToolTypes.Shape_RoundedSquare OrElse ToolType = ToolTypes.Shape_Star OrElse ToolType = ToolTypes.Shape_NoSign OrElse ToolType = ToolTypes.Shape_RegistrationTarget Then
                If ShapeModel.BackgroundColor <> value Then
                    ShapeModel.BackgroundColor = value
                End If
            End If
            f_backgroundColor = value
            f_propertiesData(DrawingStatePropertiesNames.BackgroundColor) = value
            OnDrawingStateChanged("BackgroundColor", oldValue, value)
        End Set
    End Property

    Private f_backgroundColor As Color

    ''' <summary>
    ''' ForegroundColor
    ''' </summary>
    Public Property [ForegroundColor]() As Color
        Get
            Return f_ForegroundColor
        End Get
        Set(ByVal value As Color)
            Dim oldValue As Color = Helper.CloneObject(Of Color)(f_ForegroundColor)
            ' Unlike BorderColor, this writes to both PenModel and TextModel whatever the ToolType
            ' is.
            If PenModel.BackgroundColor <> value Then
                PenModel.BackgroundColor = value
            End If
            If TextModel.ForegroundColor <> value Then
                TextModel.ForegroundColor = value
            End If
            f_ForegroundColor = value
            f_propertiesData(DrawingStatePropertiesNames.ForegroundColor) = value
            OnDrawingStateChanged("ForegroundColor", oldValue, value)
        End Set
    End Property

    Private f_ForegroundColor As Color

    ''' <summary>
    ''' Brush
    ''' </summary>
    Public Property [BrushType]() As System.Windows.Media.Brush
        Get
            Return f_brushType
        End Get
        Set(ByVal value As System.Windows.Media.Brush)
            Dim oldValue As Object = Helper.CloneObject(Of Object)(f_brushType)
            f_brushType = value
            f_propertiesData(DrawingStatePropertiesNames.BrushType) = value
            OnDrawingStateChanged("BrushType", oldValue, value)
        End Set
    End Property

    Private f_brushType As System.Windows.Media.Brush

    ''' <summary>
    ''' Font Color
    ''' </summary>
    Public Property [FontColor]() As Color
        Get
            Return f_FontColor
        End Get
        Set(ByVal value As Color)
            ' Stored and reported only; no tool model receives the font colour.
            Dim oldValue As Color = Helper.CloneObject(Of Color)(f_FontColor)
            f_FontColor = value
            f_propertiesData(DrawingStatePropertiesNames.FontColor) = value
            OnDrawingStateChanged("FontColor", oldValue, value)
        End Set
    End Property

    Private f_FontColor As Color

    ''' <summary>
    ''' FontStyle
    ''' </summary>
    Public Property [FontStyle]() As FontStyle
        Get
            Return f_FontStyle
        End Get
        Set(ByVal value As FontStyle)
            Dim oldValue As FontStyle = Helper.CloneObject(Of FontStyle)(f_FontStyle)
            f_FontStyle = value
            f_propertiesData(DrawingStatePropertiesNames.FontStyle) = value
            OnDrawingStateChanged("FontStyle", oldValue, value)
        End Set
    End Property

    Private f_FontStyle As FontStyle

    ''' <summary>
    ''' FontWeight
    ''' </summary>
    Public Property [FontWeight]() As FontWeight
        Get
            Return f_FontWeight
        End Get
        Set(ByVal value As FontWeight)
            Dim oldValue As FontWeight = Helper.CloneObject(Of FontWeight)(f_FontWeight)
            f_FontWeight = value
            f_propertiesData(DrawingStatePropertiesNames.FontWeight) = value
            OnDrawingStateChanged("FontWeight", oldValue, value)
        End Set
    End Property

    Private f_FontWeight As FontWeight

    ''' <summary>
    ''' FontStretch
    ''' </summary>
    Public Property [FontStretch]() As FontStretch
        Get
            Return f_FontStretch
        End Get
        Set(ByVal value As FontStretch)
            Dim oldValue As FontStretch = Helper.CloneObject(Of FontStretch)(f_FontStretch)
            f_FontStretch = value
            f_propertiesData(DrawingStatePropertiesNames.FontStretch) = value
            OnDrawingStateChanged("FontStretch", oldValue, value)
        End Set
    End Property

    Private f_FontStretch As FontStretch

    ''' <summary>
    ''' Font
    ''' </summary>
    Public Property [Font]() As System.Windows.Media.FontFamily
        Get
            Return f_Font
        End Get
        Set(ByVal value As System.Windows.Media.FontFamily)
            Dim oldValue As FontFamily = Helper.CloneObject(Of FontFamily)(f_Font)
            f_Font = value
            ' Handed on to TextModel as FontSize is, so TextModel's next change reports this family
            ' back rather than its old one.
            If TextModel.Font IsNot value Then
                TextModel.Font = value
            End If
            f_propertiesData(DrawingStatePropertiesNames.Font) = value
            OnDrawingStateChanged("Font", oldValue, value)
        End Set
    End Property

    Private f_Font As System.Windows.Media.FontFamily

    ''' <summary>
    ''' FontSize
    ''' </summary>
    Public Property [FontSize]() As Single
        Get
            Return f_FontSize
        End Get
        Set(ByVal value As Single)
            Dim oldValue As Single = Helper.CloneObject(Of Single)(f_FontSize)
            f_FontSize = value
            ' Written back only when TextModel differs, so a size arriving from
            ' textModel_ChnageValue stops here instead of being assigned again.
            If TextModel.FontSize <> value Then
                TextModel.FontSize = value
            End If
            f_propertiesData(DrawingStatePropertiesNames.FontSize) = value
            OnDrawingStateChanged("FontSize", oldValue, value)
        End Set
    End Property

    Private f_FontSize As Single

    ''' <summary>
    ''' FontDecorations
    ''' </summary>
    Public Property [FontDecorations]() As FontDecorations
        Get
            Return f_FontDecorations
        End Get
        Set(ByVal value As FontDecorations)
            Dim oldValue As FontDecorations = Helper.CloneObject(Of FontDecorations)(f_FontDecorations)
            f_FontDecorations = value
            f_propertiesData(DrawingStatePropertiesNames.FontDecorations) = value
            OnDrawingStateChanged("FontDecorations", oldValue, value)
        End Set
    End Property

    Private f_FontDecorations As FontDecorations

    ''' <summary>
    ''' StrokeColor
    ''' </summary>
    Public Property [StrokeColor]() As Color
        Get
            Return f_StrokeColor
        End Get
        Set(ByVal value As Color)

            Dim oldValue As Color = Helper.CloneObject(Of Color)(f_StrokeColor)
            f_StrokeColor = value
            OnDrawingStateChanged("StrokeColor", oldValue, value)
        End Set
    End Property

    ''' <summary>
    ''' Starts Transparent and, like StrokeThickness, is reported but never recorded in the
    ''' hashtable.
    ''' </summary>
    Private f_StrokeColor As Color = Colors.Transparent

    ''' <summary>
    ''' StrokeThickness
    ''' </summary>
    Public Property [StrokeThickness]() As Double
        Get
            Return f_StrokeThickness
        End Get
        Set(ByVal value As Double)
            Dim oldValue As Double = Helper.CloneObject(Of Double)(f_StrokeThickness)
            f_StrokeThickness = value
            OnDrawingStateChanged("StrokeThickness", oldValue, value)
        End Set
    End Property

    Private f_StrokeThickness As Double = 1.0F

    ''' <summary>
    ''' UserSetting
    ''' </summary>
    Public ReadOnly Property [CurrentUser]() As UserSettings
        Get
            ' Created once with the module; with no setter, the instance is never replaced.
            Return f_currentUser
        End Get
    End Property

    Private f_currentUser As UserSettings = New UserSettings()

    ''' <summary>
    ''' Model
    ''' </summary>
    Public Property [Model]() As Model
        Get
            Return f_Model
        End Get
        Set(ByVal value As Model)
            Dim oldValue As Model = Helper.CloneObject(Of Model)(f_Model)
            f_Model = value
            f_propertiesData(DrawingStatePropertiesNames.Model) = value
            OnDrawingStateChanged("Model", oldValue, value)
        End Set
    End Property

    Private f_Model As Model

#End Region

#Region "Tool models"

    ''' <summary>
    ''' TextModel
    ''' </summary>
    Public Property [TextModel]() As TextModel
        Get
            Return f_textTool
        End Get
        Set(ByVal value As TextModel)
            Dim oldValue As TextModel = Helper.CloneObject(Of TextModel)(f_textTool)
            ' Replacing a tool model swaps only the reference. The handlers attached in Sub New
            ' stay on the original instance, so a replacement Text, Shape, Pen, Gradient or
            ' Combine model's events reach no handler in this module.
            f_textTool = value
            OnDrawingStateChanged("TextModel", oldValue, value)
        End Set
    End Property

    Private f_textTool As New TextModel()

    ''' <summary>
    ''' ShapeModel
    ''' </summary>
    Public Property [ShapeModel]() As ShapeModel
        Get
            Return f_shapeTool
        End Get
        Set(ByVal value As ShapeModel)
            Dim oldValue As ShapeModel = Helper.CloneObject(Of ShapeModel)(f_shapeTool)
            f_shapeTool = value
            OnDrawingStateChanged("ShapeModel", oldValue, value)
        End Set
    End Property

    Private f_shapeTool As New ShapeModel()

    ''' <summary>
    ''' PenModel
    ''' </summary>
    Public Property [PenModel]() As PenModel
        Get
            Return f_penTool
        End Get
        Set(ByVal value As PenModel)
            Dim oldValue As PenModel = Helper.CloneObject(Of PenModel)(f_penTool)
            f_penTool = value
            OnDrawingStateChanged("PenModel", oldValue, value)
        End Set
    End Property

    Private f_penTool As New PenModel()

    ''' <summary>
    ''' GradientModel
    ''' </summary>
    Public Property [GradientModel]() As GradientModel
        Get
            Return f_gradientModel
        End Get
        Set(ByVal value As GradientModel)
            Dim oldValue As GradientModel = Helper.CloneObject(Of GradientModel)(f_gradientModel)
            f_gradientModel = value
            OnDrawingStateChanged("GradientModel", oldValue, value)
        End Set
    End Property

    Private f_gradientModel As New GradientModel()

    ''' <summary>
    ''' Brush Effect Type
    ''' </summary>
    Public Property [BrushEffectType]() As BrushEffectTypes
        Get
            Return f_brushEffectType
        End Get
        Set(ByVal value As BrushEffectTypes)
            Dim oldValue As BrushEffectTypes = Helper.CloneObject(Of BrushEffectTypes)(f_brushEffectType)
            f_brushEffectType = value
            OnDrawingStateChanged("BrushEffectType", oldValue, value)
        End Set
    End Property

    Private f_brushEffectType As BrushEffectTypes = BrushEffectTypes.Brighten

    ''' <summary>
    ''' Combine Model Settings.
    ''' </summary>
    Public Property [CombineModelSettings]() As CombineModel
        Get
            Return f_CombineModelSettings
        End Get
        Set(ByVal value As CombineModel)
            Dim oldValue As CombineModel = Helper.CloneObject(Of CombineModel)(f_CombineModelSettings)
            f_CombineModelSettings = value
            OnDrawingStateChanged("CombineModelSettings", oldValue, value)
        End Set
    End Property

    Private f_CombineModelSettings As New CombineModel()

#End Region

#Region "Other"

    ''' <summary>
    ''' Text
    ''' </summary>
    Public Property [Text]() As TextBox
        Get
            Return f_Text
        End Get
        Set(ByVal value As TextBox)
            f_Text = value
        End Set
    End Property

    Private f_Text As TextBox

    ''' <summary>
    ''' Return property value, specified by key.
    ''' </summary>
    ''' <param name="propertyKey">Property key.</param>
    ''' <returns>Returns property value.</returns>
    Public Function GetPropertyValue(ByVal propertyKey As String) As Object
        ' Only properties whose setter has run have an entry. A value set solely in Sub New, such
        ' as ToolType at None, returns Nothing until first assigned. Settings such as Sides,
        ' StrokeColor or BrushEffect are never recorded.
        If f_propertiesData.ContainsKey(propertyKey) Then
            Return f_propertiesData(propertyKey)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Text box Position
    ''' </summary>
    Public Property [Position]() As Point
        Get
            Return f_Position
        End Get
        Set(ByVal value As Point)
            ' Holds (0, 0) as the marker that toolModel_Move reads as "no tracked object".
            f_Position = value
        End Set
    End Property

    Dim f_Position As New Point
    ''' <summary>
    ''' Drag to new Position
    ''' </summary>
    Public Property [MoveTo]() As Point
        Get
            Return f_move
        End Get
        Set(ByVal value As Point)
            ' Holds the last delta computed by toolModel_Move, zero ones included. Move listeners
            ' receive EventArgs.Empty and read the delta here.
            f_move = value
        End Set
    End Property
    Private f_move As New Point

    ''' <summary>
    ''' RotateAngle
    ''' </summary>
    Public Property RotateAngle() As Integer
        Get
            Return f_RotateAngle
        End Get
        Set(value As Integer)
            ' No range check or change event; any Integer is stored as given, as with both flips
            ' below.
            f_RotateAngle = value
        End Set
    End Property

    Private f_RotateAngle As Integer


    ''' <summary>
    ''' FlipHorizontal
    ''' </summary>
    Public Property FlipHorizontal() As Integer
        Get
            Return f_FlipHoriz
        End Get
        Set(value As Integer)
            f_FlipHoriz = value
        End Set
    End Property

    Private f_FlipHoriz As Integer

    ''' <summary>
    ''' FlipVerticaly
    ''' </summary>
    Public Property FlipVertical() As Integer
        Get
            Return f_FlipVert
        End Get
        Set(value As Integer)
            f_FlipVert = value
        End Set
    End Property

    Private f_FlipVert As Integer


    ''' <summary>
    ''' Created in Sub New. Keys are DrawingStatePropertiesNames members, and each maps to the last
    ''' value assigned through that property's setter.
    ''' </summary>
    Private f_propertiesData As Hashtable

    Public cwInstance As Object

#Region "Drawing property mechanics"

    ''' <summary>
    ''' Declared with Dim at module level, which makes it Private.
    ''' </summary>
    Dim f_BufferModel As New List(Of CombineModelInstance)

    ''' <summary>
    ''' Field for applying "Window Counter" property.
    ''' </summary>
    Private f_WindowCounter As Integer
    ''' <summary>
    ''' Field for applying "Buffer Graphs Elements" collection.
    ''' </summary>
    Private f_graphsBuffer As New List(Of PropertiesGraphicsBase)()

    ''' <summary>
    ''' State's properties change event.
    ''' </summary>
    Public Event DrawingStateChanged As EventHandler(Of DrawingStateChangedEventArgs)

    ''' <summary>
    ''' Handle changes in drawing state.
    ''' </summary>
    ''' <param name="changedProperty">Name of changed drawing state's properpy.</param>
    ''' <param name="oldValue">Old state property's value.</param>
    ''' <param name="newValue">New state property's value.</param>
    Private Sub OnDrawingStateChanged(ByVal changedProperty As PropertyInfo, ByVal oldValue As Object, ByVal newValue As Object)
        ' Overload taking a PropertyInfo; the setters shown all use the string overload below.
        If Not (changedProperty Is Nothing) Then
            Dim sender = Nothing
            Dim concreteOldValue = oldValue
            Dim concreteNewValue = newValue
            ' Equals is called on the old value, so oldValue must not be Nothing. Boxed structures
            ' compare by value, and other objects by their own Equals.
            If Not oldValue.Equals(newValue) Then
                RaiseEvent DrawingStateChanged(sender, New DrawingStateChangedEventArgs(changedProperty, concreteOldValue, concreteNewValue))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handle changes in drawing state.
    ''' </summary>
    ''' <param name="changedPropertyName">Name of changed drawing state's properpy.</param>
    ''' <param name="oldValue">Old state property's value.</param>
    ''' <param name="newValue">New state property's value.</param>
    Private Sub OnDrawingStateChanged(ByVal changedPropertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
        ' The sender is always Nothing, so listeners tell changes apart by the property name in
        ' the arguments. An empty name raises nothing.
        If Not String.IsNullOrEmpty(changedPropertyName) Then
            Dim sender = Nothing
            Dim concreteOldValue = oldValue
            Dim concreteNewValue = newValue
            ' Example: setting BorderThickness from 1.0 to 1.0 compares equal and raises nothing,
            ' while 1.0 to 2.5 raises with old 1.0 and new 2.5.
            If Not oldValue.Equals(newValue) Then
                RaiseEvent DrawingStateChanged(sender, New DrawingStateChangedEventArgs(changedPropertyName, concreteOldValue, concreteNewValue))
            End If
        End If
    End Sub

#End Region 'Drawing property mechanics

#End Region

#End Region 'Public members

End Module
