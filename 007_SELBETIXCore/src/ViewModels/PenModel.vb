' Holds a border thickness, starting at 5, and a background colour for this tool model, and
' reports every assignment to bindings and to ChangeValue listeners.
Imports System.Windows.Media

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Windows

Namespace ViewModels
Namespace ToolsModels

Public Class PenModel
    Inherits ToolModel

#Region " Events "

    Public Event ChangeValue As EventHandler

#End Region

#Region " Fields "

    Private f_BorderThickness As Double = 5
    Private f_backgroundColor As Color

#End Region

#Region " Constructors "

#End Region

#Region " Properties "

    Public Property BorderThickness As Double
        Get
            Return f_BorderThickness
        End Get

        Set(value As Double)
            ' There is no equality check, so assigning the current value still notifies and raises
            ' ChangeValue; the property-changed notice goes out before ChangeValue.
            f_BorderThickness = value
            NotifyPropertyChanged("BorderThickness")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property BackgroundColor As System.Windows.Media.Color
        Get
            Return f_backgroundColor
        End Get

        Set(value As System.Windows.Media.Color)
            f_backgroundColor = value
            NotifyPropertyChanged("BackgroundColor")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

#End Region

#Region " Methods "
#End Region

End Class
End Namespace
End Namespace
