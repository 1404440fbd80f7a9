' Base view model for tool models, holding a position pair and a selected-position pair, each of
' which stores its value and notifies bindings under the property's own name.
Namespace ViewModels
Namespace ToolsModels
Public Class ToolModel

    Inherits BaseViewModel

    Private x As Double

    Private y As Double

    Private xSelected As Double
    Private ySelected As Double

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Overridable so that subclasses such as ShapeModel can raise extra events around the base
    ''' setter; bindings must use the spelling XPositon, because that is the name the notice
    ''' carries.
    ''' </summary>
    Public Overridable Property XPositon As Double
        Get
            ' Returns the stored position as it was set.
            Return x
        End Get
        Set(value As Double)
            x = value
            NotifyPropertyChanged("XPositon")
        End Set
    End Property

    Public Overridable Property YPositon As Double
        Get
            ' The same rule as XPositon applies.
            Return y
        End Get
        Set(value As Double)
            y = value
            NotifyPropertyChanged("YPositon")
        End Set
    End Property


    Public Overridable Property X_Selected As Double
        Get
            Return xSelected
        End Get
        Set(value As Double)
            xSelected = value
            NotifyPropertyChanged("X_Selected")
        End Set
    End Property

    Public Overridable Property Y_Selected As Double
        Get
            Return ySelected
        End Get
        Set(value As Double)
            ySelected = value
            NotifyPropertyChanged("Y_Selected")
        End Set
    End Property
End Class
End Namespace
End Namespace
