' Holds a two-value position and three angles for binding to a status bar view. Each property
' setter stores its value in a private field and then raises NotifyPropertyChanged, inherited from
' BaseViewModel, with the property's own name. It does so even when the new value equals the old
' one. SetCoordinates and SetAngles write through those setters, so one call raises one
' notification per value.
Namespace ViewModels
Public Class StatusBarViewModel
    Inherits BaseViewModel
    Private _x As Double
    Private _y As Double
    Private _angleX As Double
    Private _angleY As Double
    Private _angleZ As Double

    Public Property X() As Double
        Get
            Return _x
        End Get
        Set(ByVal value As Double)
            _x = value
            NotifyPropertyChanged("X")
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _y
        End Get
        Set(ByVal value As Double)
            _y = value
            NotifyPropertyChanged("Y")
        End Set
    End Property

    Public Property AngleX() As Double
        Get
            Return _angleX
        End Get
        Set(ByVal value As Double)
            _angleX = value
            NotifyPropertyChanged("AngleX")
        End Set
    End Property

    Public Property AngleY() As Double
        Get
            Return _angleY
        End Get
        Set(ByVal value As Double)
            _angleY = value
            NotifyPropertyChanged("AngleY")
        End Set
    End Property

    Public Property AngleZ() As Double
        Get
            Return _angleZ
        End Get
        Set(ByVal value As Double)
            _angleZ = value
            NotifyPropertyChanged("AngleZ")
        End Set
    End Property

    ''' <summary>
    ''' Goes through the setters so bound views see both changes; X is stored and notified before Y
    ''' is assigned.
    ''' </summary>
    Public Sub SetCoordinates(ByVal coordinateX As Double, ByVal coordinateY As Double)
        Me.X = coordinateX
        Me.Y = coordinateY
    End Sub

    Public Sub SetAngles(ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Me.AngleX = x
        Me.AngleY = y
        Me.AngleZ = z
    End Sub

End Class 'StatusBarViewModel
End Namespace
