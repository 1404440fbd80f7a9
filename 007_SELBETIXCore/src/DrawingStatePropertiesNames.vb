''' <summary>
''' Keys under which GlobalDrawingState files its property values; each key is the property's
''' name, as GetPropertyValue and DrawingStateChangedEventArgs.ChangedPropertyName use it.
''' </summary>
Public NotInheritable Class DrawingStatePropertiesNames
    ''' <summary>
    ''' Each string repeats its constant's name exactly, so code using the constant and code using
    ''' the property name look up the same key.
    ''' </summary>
    Public Const WindowCounter As String = "WindowCounter"
    Public Const GraphsBuffer As String = "GraphsBuffer"
    Public Const ToolType As String = "ToolType"
    Public Const ShapeType As String = "ShapeType"
    Public Const BorderColor As String = "BorderColor"
    ''' <summary>
    ''' BorderThickness and the pen, brush and shape thickness keys below are four separate strings,
    ''' so each files its own value.
    ''' </summary>
    Public Const BorderThickness As String = "BorderThickness"
    Public Const PenBorderThickness As String = "PenBorderThickness"
    Public Const BrushBorderThickness As String = "BrushBorderThickness"
    Public Const ShapeBorderThickness As String = "ShapeBorderThickness"
    ''' <summary>
    ''' Background, foreground, border and font colours each have a key of their own.
    ''' </summary>
    Public Const BackgroundColor As String = "BackgroundColor"
    Public Const ForegroundColor As String = "ForegroundColor"
    Public Const BrushType As String = "BrushType"
    Public Const FontColor As String = "FontColor"
    Public Const FontStyle As String = "FontStyle"
    Public Const FontWeight As String = "FontWeight"
    Public Const FontStretch As String = "FontStretch"
    Public Const Font As String = "Font"
    Public Const FontSize As String = "FontSize"
    Public Const FontDecorations As String = "FontDecorations"
    Public Const Model As String = "Model"
End Class
