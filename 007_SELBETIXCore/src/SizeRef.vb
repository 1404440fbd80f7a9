''' <summary>
''' Mutable class holder for a WPF Size, built from a Size or from width and height.
''' </summary>
Public Class SizeRef
    Public size As System.Windows.Size
    Public Sub New(ByVal sizeVal As System.Windows.Size)
        size = sizeVal
    End Sub
    Public Sub New(ByVal width As Double, ByVal height As Double)
        size = New System.Windows.Size(width, height)
    End Sub
End Class
