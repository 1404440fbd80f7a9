' Holds the current ToolModel and notifies bindings only when a different instance is assigned.
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Windows

Namespace ViewModels
Namespace ToolsModels

Public Class PreviewToolsModel

    Inherits BaseViewModel

#Region " Fields "
    Dim f_currentTool As ToolModel

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    Public Property CurrentTool As ToolModel

        Get

            Return f_currentTool

        End Get

        Set(value As ToolModel)
            ' Compares by reference, so reassigning the same instance, or Nothing while it is
            ' already Nothing, raises no notification.
            If value IsNot f_currentTool Then
                f_currentTool = value

                NotifyPropertyChanged("CurrentTool")
            End If
        End Set
    End Property


#End Region

#Region " Methods "
#End Region

End Class

End Namespace
End Namespace
