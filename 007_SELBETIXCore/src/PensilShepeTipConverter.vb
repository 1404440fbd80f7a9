''' <summary>
''' Maps a DrawingGenerals.PensilShapeTips value to the canvas's pencil tip value (the type of
''' DrawingCanvas.PolyLineTip, passed as targetType) by position, as BrushEffectConverter does.
''' </summary>
Public Class PensilShepeTipConverter
    Inherits BrushEffectConverter
End Class
