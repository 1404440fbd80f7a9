' A Slider whose value still changes, but which passes change notifications to the base class only
' while IsMouseUp is True.
Imports System.Windows
Imports System.Windows.Controls

Namespace Controls.UIControls
Public Class UISlider
    Inherits System.Windows.Controls.Slider

    Public IsMouseUp As Boolean = False

    Protected Overloads Overrides Sub OnValueChanged(ByVal oldValue As Double, ByVal newValue As Double)
        ' Skipping the base call means the ValueChanged event is not raised.
        If IsMouseUp Then
            MyBase.OnValueChanged(oldValue, newValue)
        End If

    End Sub
End Class
End Namespace
