Imports System.Windows.Markup

''' <summary>
''' Maps a DrawingGenerals.PensilShapeTips value to the canvas's pencil tip value (the type of DrawingCanvas.PolyLineTip, passed
''' as targetType), whose members stand in the same order.
''' </summary>
Public Class PensilShepeTipConverter
    Inherits MarkupExtension
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Return [Enum].ToObject(targetType, CInt(value))
    End Function

    ''' <summary>
    ''' One-way only. Writing back throws NotImplementedException.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Throw New NotImplementedException
    End Function

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return Me
    End Function
End Class
