' Declares the Statusbar class with no members of its own.
Namespace Controls.UIControls
Public Class Statusbar

End Class
End Namespace
