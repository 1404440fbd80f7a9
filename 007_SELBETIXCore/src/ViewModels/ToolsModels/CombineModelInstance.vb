Imports System.Windows.Media

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Windows

Namespace ViewModels.ToolsModels
''' <summary>
''' One entry in the combined-image layer list. No setter compares against the old value, so
''' assigning the same value still raises PropertyChanged.
''' </summary>
Public Class CombineModelInstance
    Inherits BaseViewModel

    ''' <summary>
    ''' The constructor writes the fields directly, so no PropertyChanged fires and
    ''' GlobalDrawingState.CM_ChangeSelected is not called; IsSelected and IsTop start False,
    ''' ModelAngle starts 0 and ModelPosition starts at (0,0).
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal image As System.Windows.Media.Imaging.BitmapImage, ByVal index As Integer, ByVal size As System.Windows.Point)
        f_Name = name
        f_Image = image
        ' The index is taken as given, with no check against other entries in the list.
        f_index = index
        f_ModelSize = size
        ' A new model's graphic starts unflipped and fully opaque.
        f_ModelScale = New System.Windows.Point(1, 1)
        f_opacity = 1
    End Sub

    Public Property Name As String
        Get
            Return f_Name
        End Get
        Set(value As String)
            f_Name = value
            NotifyPropertyChanged("Name")
        End Set
    End Property

    Private f_Name As String

    ''' <summary>
    ''' ModelImageSource may be set to Nothing; the new value is stored and notified like any other.
    ''' </summary>
    Public Property ModelImageSource As System.Windows.Media.Imaging.BitmapImage
        Get
            Return f_Image
        End Get
        Set(value As System.Windows.Media.Imaging.BitmapImage)
            f_Image = value
            NotifyPropertyChanged("ModelImageSource")
        End Set
    End Property


    Private f_Image As System.Windows.Media.Imaging.BitmapImage

    ''' <summary>
    ''' Every assignment, even of an unchanged value, notifies first and then calls
    ''' GlobalDrawingState.CM_ChangeSelected. The global handler therefore runs after the new value
    ''' is already readable.
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return f_IsSelected
        End Get
        Set(value As Boolean)
            f_IsSelected = value
            NotifyPropertyChanged("IsSelected")
            GlobalDrawingState.CM_ChangeSelected()
        End Set
    End Property

    ''' <summary>
    ''' The constructor leaves this at False, so only a later assignment through IsSelected triggers
    ''' the global selection handler.
    ''' </summary>
    Private f_IsSelected As Boolean

    Public Property Index As Integer
        Get
            Return f_index
        End Get
        Set(value As Integer)
            ' Index is stored without reordering or renumbering any other entry, so callers that
            ' move layers must keep the indices consistent themselves.
            f_index = value
            NotifyPropertyChanged("Index")
        End Set
    End Property

    Private f_index As Integer

    ''' <summary>
    ''' Opacity starts at 1 from the constructor and is not clamped, so a value outside 0 to 1 is
    ''' stored as given.
    ''' </summary>
    Public Property OpacityModel As Double
        Get
            Return f_opacity
        End Get
        Set(value As Double)
            f_opacity = value
            NotifyPropertyChanged("OpacityModel")
        End Set
    End Property

    Private f_opacity As Double

    ''' <summary>
    ''' The angle starts at 0 and is stored without normalizing, so 370 stays 370.
    ''' </summary>
    Public Property ModelAngle As Double
        Get
            Return f_ModelAngle
        End Get
        Set(value As Double)
            f_ModelAngle = value
            NotifyPropertyChanged("ModelAngle")
        End Set
    End Property

    Private f_ModelAngle As Double

    ''' <summary>
    ''' The constructor sets the scale to (1,1); the setter only stores and notifies.
    ''' </summary>
    Public Property ModelScale As System.Windows.Point
        Get
            Return f_ModelScale
        End Get
        Set(value As System.Windows.Point)
            f_ModelScale = value
            NotifyPropertyChanged("ModelScale")
        End Set
    End Property

    Private f_ModelScale As System.Windows.Point

    Public Property ModelPosition As System.Windows.Point
        Get
            Return f_ModelPosition
        End Get
        Set(value As System.Windows.Point)
            f_ModelPosition = value
            NotifyPropertyChanged("ModelPosition")
        End Set
    End Property

    Private f_ModelPosition As System.Windows.Point

    ''' <summary>
    ''' The constructor fills this from its size argument, and later assignments replace the whole
    ''' Point.
    ''' </summary>
    Public Property ModelSize As System.Windows.Point
        Get
            Return f_ModelSize
        End Get
        Set(value As System.Windows.Point)
            f_ModelSize = value
            NotifyPropertyChanged("ModelSize")
        End Set
    End Property

    Private f_ModelSize As System.Windows.Point

    ''' <summary>
    ''' Setting IsTop changes no other entry and leaves Index untouched, so it can disagree with the
    ''' list order unless callers keep the two in step.
    ''' </summary>
    Public Property IsTop As Boolean
        Get
            Return _istop
        End Get
        Set(value As Boolean)
            _istop = value
            NotifyPropertyChanged("IsTop")
        End Set
    End Property

    Private _istop As Boolean
End Class
End Namespace
