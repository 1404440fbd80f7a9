' Adds the image filter keys to the partial ActionNames class; each value equals its constant
' name, with no Action suffix.
Partial Public Class ActionNames
    Public Class ImageFilters
        Public Const ImageProperties As String = "ImageProperties"
        Public Const FlipHorizontal As String = "FlipHorizontal"
        Public Const FlipVertical As String = "FlipVertical"
        Public Const RotateCW As String = "RotateCW"
        Public Const RotateCCW As String = "RotateCCW"
        Public Const Resize As String = "Resize"
        Public Const FilterBrowser As String = "FilterBrowser"
    End Class
End Class
