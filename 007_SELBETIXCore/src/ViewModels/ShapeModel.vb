' Holds a border colour, a background colour and a border thickness starting at 1, raising
' ChangeValue on each assignment, and adds a Move event to the position properties inherited from
' ToolModel.
Imports System.Windows.Media

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Windows
Namespace ViewModels
Namespace ToolsModels
Public Class ShapeModel
    Inherits ToolModel

#Region " Events "

    Public Event ChangeValue As EventHandler

    ''' <summary>
    ''' Raised only by the XPositon and YPositon setters; X_Selected and Y_Selected are not
    ''' overridden, so changing them never raises it.
    ''' </summary>
    Public Event Move As EventHandler

#End Region

#Region " Fields "

    Private f_BorderColor As Color

    Private f_backgroundColor As Color

    Private f_BorderThickness As Double = 1

#End Region

#Region " Constructors "
#End Region

#Region " Properties "

    Public Property BorderColor As Color
        Get
            Return f_BorderColor
        End Get
        Set(value As Color)
            f_BorderColor = value
            NotifyPropertyChanged("BorderColor")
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

    Public Property BorderThickness As Double
        Get
            Return f_BorderThickness
        End Get
        Set(value As Double)
            ' No range check: zero or negative values are stored as given.
            f_BorderThickness = value
            NotifyPropertyChanged("BorderThickness")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The movement spinners set the selected shape's corner; each change raises Move.
    ''' </summary>
    Public Overrides Property XPositon As Double
        Get
            Return MyBase.XPositon
        End Get
        Set(value As Double)
            ' The base setter stores the value and sends the XPositon notice first, so a Move
            ' handler reads the new value; every assignment raises Move, even when the value is
            ' unchanged.
            MyBase.XPositon = value
            RaiseEvent Move(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Overrides Property YPositon As Double
        Get
            Return MyBase.YPositon
        End Get
        Set(value As Double)
            ' Same order as XPositon: stored and notified as YPositon, then Move.
            MyBase.YPositon = value
            RaiseEvent Move(Me, System.EventArgs.Empty)
        End Set
    End Property

#End Region

End Class
End Namespace
End Namespace
