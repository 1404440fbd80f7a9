' Declares the SliderBox class with no members of its own.
Namespace Controls.UIControls
Public Class SliderBox

End Class
End Namespace
