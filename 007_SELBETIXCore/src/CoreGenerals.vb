' Declares the enumerations shared across the core: undo stack results, action execution results,
' zoom, document status, brush effects, button states, pen tips, shapes, tools, shape painting and
' window states. Several members are aliases that share another member's value.
Option Strict On
Option Explicit On

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.Actions.MenuActions
Imports System.Windows

Public Module ActionGenerals

    ''' <summary>
    ''' Members count up from 0 without explicit values, so ActionNotPresent is 5. ActionsReverted
    ''' and ActionReverted are also set to 5, so all three compare equal and a Select Case on the
    ''' value cannot tell them apart.
    ''' </summary>
    Public Enum ActionStackStatus
        ActionAdded
        ActionRemoved
        StackCleared
        OperationError
        ActionDuplicate
        ActionNotPresent
        ActionsReverted = 5
        ActionReverted = 5
    End Enum

    Public Enum ExecuteStatus
        DoneSuccess
        ExitWithError
        NotStarted
        BlockedExecution
        NotImplemented
    End Enum

    Public Enum ZoomType
        Reset
        ZoomIn
        ZoomOut
        ZoomReset = Reset
    End Enum

End Module

Public Module DocumentGenerals

    Public Enum DocumentStatus
        HasChanges
        Saved
        NotChanged
        NewWindow
    End Enum

End Module

Public Module DrawingGenerals

    Public Enum BrushEffectTypes
        Brighten
        Darken
        AddRed
        AddGreen
        AddBlue
    End Enum

    Public Enum BrushEffects
        Brighten
        Darken
        AddRed
        AddGreen
        AddBlue
    End Enum

    ''' <summary>
    ''' Members are single bits that can be combined, e.g. Pressed Or LeftButton gives 5. Down,
    ''' MouseUp and NotPressed are aliases for Pressed, Released and Default.
    ''' </summary>
    <Flags()> _
    Public Enum ButtonState
        [Default] = 0
        Pressed = 1
        Released = 2
        LeftButton = 4
        RightButton = 8
        None = 16
        Toggled = 32
        MouseHover = 64
        MouseUnHover = 128
        Down = Pressed
        MouseUp = Released
        NotPressed = [Default]
    End Enum

    Public Enum PenType
        Point
        BevelToLeft
        BevelToRight
        Vertical
        Horizontal
        Pointer = Point
    End Enum

    Public Enum PensilShapeTips
        Point
        BevelToLeft
        BevelToRight
        Horizontal
        Vertical
    End Enum

    ''' <summary>
    ''' Stored in a Byte. The members up to Polygon are single bits, but Arrow is 96, which equals
    ''' Line Or Polygon, so a bit test for Line or Polygon also matches Arrow.
    ''' </summary>
    Public Enum ShapeTypes As Byte
        None = 1
        Rectangle = 2
        Square = 4
        Ellipse = 8
        Circle = 16
        Line = 32
        Polygon = 64
        Arrow = 96
    End Enum

    ''' <summary>
    ''' Members count from None at 0 to Shape_Polygon at 22, within Byte range. The names after it
    ''' are aliases such as Cursor for Pointer and Line for Shape_Line.
    ''' </summary>
    Public Enum ToolTypes As Byte
        None
        Pointer
        Pen
        Eraser
        Fill
        Image
        Brush
        Text
        GradientFill
        Shape
        Shape_Rectangle
        Shape_Square
        Shape_Ellipse
        Shape_Circle
        Shape_Arrow
        Shape_CheckMark
        Shape_RoundedSquare
        Shape_Star
        Shape_NoSign
        Shape_RegistrationTarget
        Shape_ThumbTask
        Shape_Line
        Shape_Polygon
        Cursor = Pointer
        FloodFill = Fill
        Edittext = Text
        Rectangle = Shape_Rectangle
        Square = Shape_Square
        Ellipse = Shape_Ellipse
        Circle = Shape_Circle
        Arrow = Shape_Arrow
        Checkmark = Shape_CheckMark
        RoundedSquare = Shape_RoundedSquare
        Star = Shape_Star
        NoSign = Shape_NoSign
        RegistrationTarget = Shape_RegistrationTarget
        Line = Shape_Line
        Polygon = Shape_Polygon
    End Enum

End Module

Public Module ShapeGenerals

    ''' <summary>
    ''' Vector = 0
    ''' Bitmap = 1
    ''' </summary>
    Public Enum ShapePaintingType
        Vector
        Bitmap
    End Enum

End Module

Public Module WindowGenerals

    Public Enum WindowStates
        Normal
        Maximized
        Minimized
    End Enum

End Module
