Imports System.Windows

Namespace Controls.UIControls
Partial Public Class WatingControl


End Class
End Namespace
