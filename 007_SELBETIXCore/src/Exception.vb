' Declares six marker exception types with no members of their own; callers tell failures apart by
' type, and GlobExtensions.FindResourceObject raises EmptyResorceException.
Option Strict ON

Imports SELBETIX.Core.Mathematic
Imports System.Windows.Media.Animation
Imports SELBETIX.Core.Helper

Public Class ActionUndoException
    Inherits Exception
End Class
Public Class ActionRedoException
    Inherits Exception
End Class
Public Class EmptyResorceException
    Inherits Exception
End Class
Public Class GetLocalizationRDException
    Inherits Exception
End Class
Public Class EmptyWindowIdException
    Inherits Exception
End Class
Public Class ExistCollectionPrimitiveException
    Inherits Exception
End Class
