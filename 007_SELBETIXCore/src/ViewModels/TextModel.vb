Imports System.Windows.Media

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Windows

Namespace ViewModels
Namespace ToolsModels

''' <summary>
''' Text tool settings. Style setters notify and then raise ChangeValue. Position setters notify
''' and then raise Move, so ChangeValue listeners are not told about moves.
''' </summary>
Public Class TextModel
    Inherits ToolModel

#Region " Events "

    ''' <summary>
    ''' ChangeValue is raised by all nine style setters (FontSize, Font, ForegroundColor,
    ''' BackgroundColor, StrokeColor, StrokeThickness, Bold, Italic, Underline), always after
    ''' PropertyChanged, so a handler that reads the model already sees the new value.
    ''' </summary>
    Public Event ChangeValue As EventHandler
    ''' <summary>
    ''' Move is raised only by the XPositon and YPositon setters; a caller that sets both
    ''' coordinates fires it twice, and the first handler call sees the new x with the old y.
    ''' </summary>
    Public Event Move As EventHandler

#End Region

#Region " Fields "

    ''' <summary>
    ''' FontSize starts at 0 and Font at Nothing until they are set.
    ''' </summary>
    Private font_size As Double
    Private f_Font As FontFamily
    ''' <summary>
    ''' Both colors start as the default Color structure with every channel zero, so until a color
    ''' is assigned they stay fully transparent.
    ''' </summary>
    Private f_ForegroundColor As Color
    Private f_backgroundColor As Color
    ''' <summary>
    ''' A transparent stroke with thickness 1 keeps the outline invisible until a color is chosen.
    ''' </summary>
    Private f_StrokeColor As Color = System.Windows.Media.Colors.Transparent
    Private f_StrokeThickness As Double = 1
    ''' <summary>
    ''' Bold, Italic and Underline all start False.
    ''' </summary>
    Private f_bold As Boolean
    Private f_italic As Boolean
    Private f_Underline As Boolean
    ''' <summary>
    ''' The position overrides below never call the ToolModel implementations, so for a TextModel
    ''' the position lives only in these two fields.
    ''' </summary>
    Private x As Double
    Private y As Double
    ''' <summary>
    ''' The selected coordinates are stored apart from x and y, and changing one pair never changes
    ''' the other.
    ''' </summary>
    Private xSelected As Double
    Private ySelected As Double

#End Region

#Region " Constructors "
#End Region

#Region " Properties "

    ''' <summary>
    ''' There is no range check, so 0, negative or very large sizes are stored and passed to
    ''' ChangeValue listeners unchanged.
    ''' </summary>
    Public Property FontSize As Double
        Get
            Return font_size
        End Get
        Set(value As Double)
            font_size = value
            ' The field is written before notifying, so bindings and ChangeValue handlers reading
            ' FontSize get the new value; the same write-notify-raise order holds in every style
            ' setter.
            NotifyPropertyChanged("FontSize")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' Assigning Nothing is accepted, stored and still raises ChangeValue, so listeners must handle
    ''' a missing font.
    ''' </summary>
    Public Property Font As FontFamily
        Get
            Return f_Font
        End Get
        Set(value As FontFamily)
            f_Font = value
            NotifyPropertyChanged("Font")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property


    Public Property ForegroundColor As Color
        Get
            Return f_ForegroundColor
        End Get
        Set(value As Color)
            f_ForegroundColor = value
            NotifyPropertyChanged("ForegroundColor")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property BackgroundColor As Color
        Get
            Return f_backgroundColor
        End Get
        Set(value As Color)
            f_backgroundColor = value
            NotifyPropertyChanged("BackgroundColor")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property StrokeColor As Color
        Get
            Return f_StrokeColor
        End Get
        Set(value As Color)
            f_StrokeColor = value
            NotifyPropertyChanged("StrokeColor")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The setter does no check, so 0 or a negative thickness is stored as given.
    ''' </summary>
    Public Property StrokeThickness As Double
        Get
            Return f_StrokeThickness
        End Get
        Set(value As Double)
            f_StrokeThickness = value
            NotifyPropertyChanged("StrokeThickness")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property Bold As Boolean
        Get
            Return f_bold
        End Get
        Set(value As Boolean)
            f_bold = value
            NotifyPropertyChanged("Bold")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property Italic As Boolean
        Get
            Return f_italic
        End Get
        Set(value As Boolean)
            f_italic = value
            NotifyPropertyChanged("Italic")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property Underline As Boolean
        Get
            Return f_Underline
        End Get
        Set(value As Boolean)
            f_Underline = value
            NotifyPropertyChanged("Underline")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' These overrides use this class's own x and y fields and also raise Move.
    ''' </summary>
    Public Overrides Property XPositon As Double
        Get
            Return x
        End Get
        Set(value As Double)
            x = value
            NotifyPropertyChanged("XPositon")
            ' Raising an event with no subscribers does nothing in Visual Basic, so the setter
            ' also works before any view attaches a handler.
            RaiseEvent Move(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Overrides Property YPositon As Double
        Get
            Return y
        End Get
        Set(value As Double)
            y = value
            NotifyPropertyChanged("YPositon")
            RaiseEvent Move(Me, System.EventArgs.Empty)
        End Set
    End Property

    ''' <summary>
    ''' The selected coordinates likewise use this class's own fields.
    ''' </summary>
    Public Overrides Property X_Selected As Double
        Get
            Return xSelected
        End Get
        Set(value As Double)
            ' Unlike XPositon, this setter raises neither Move nor ChangeValue, so only
            ' PropertyChanged listeners learn of the change; Y_Selected behaves the same.
            xSelected = value
            NotifyPropertyChanged("X_Selected")
        End Set
    End Property

    Public Overrides Property Y_Selected As Double
        Get
            Return ySelected
        End Get
        Set(value As Double)
            ySelected = value
            NotifyPropertyChanged("Y_Selected")
        End Set
    End Property

#End Region

#Region " Methods "
#End Region

End Class
End Namespace
End Namespace
