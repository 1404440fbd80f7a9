Namespace AdditionalShapes.Properties
    ''' <summary>
    ''' The values of PropertiesAdditionalShapeBase.AdditionalMark that a saved image carries; 0
    ''' marks a plain image.
    ''' </summary>
    Public Enum AdditionalMarks As Integer
        ThumbTaask = 7
    End Enum
End Namespace
