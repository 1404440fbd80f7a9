Imports SELBETIX.Core.ViewModels

''' <summary>
''' The settings panels' sliders send their bound model value only when asked
''' (UpdateSourceTrigger=Explicit).
''' </summary>
Module LiveSlider
    ''' <summary>
    ''' With live preview on, a slider moved by the mouse writes its bound model value as it moves;
    ''' with it off, the binding writes nothing and the panel's mouse-up handler writes the value.
    ''' </summary>
    Sub UpdateWhileDragged(ByVal slider As Object, ByVal model As Model3dViewModel)
        Dim moved As System.Windows.Controls.Slider = CType(slider, System.Windows.Controls.Slider)
        If model IsNot Nothing AndAlso model.LivePreview AndAlso moved.IsMouseCaptureWithin Then
            moved.GetBindingExpression(System.Windows.Controls.Slider.ValueProperty).UpdateSource()
        End If
    End Sub
End Module
