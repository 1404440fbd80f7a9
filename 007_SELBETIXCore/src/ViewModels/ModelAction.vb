' Holds one adjustable parameter of a 3D preview model: a name, a current value and a minimum and
' maximum, with change notifications raised through the inherited NotifyPropertyChanged. The value
' changes only while LivePreview is True, and every accepted value is rounded to two decimals.
' ActionBended and ActionValueLess are read-only views of that same stored value, so the
' ActionValue setter raises notifications for all three.
Namespace ViewModels
    Public Class ModelAction
        Inherits BaseViewModel


#Region " Constructors "

        Sub New()

        End Sub


        ''' <summary>
        ''' Writes the fields directly, so no notifications are raised and the LivePreview check is
        ''' skipped. This constructor sets Bended to True, while the parameterless one leaves it
        ''' False. LivePreview stays False here, so later ActionValue assignments are dropped until
        ''' LivePreview is switched on.
        ''' </summary>
        Sub New(ByVal name As String, ByVal value As Double, ByVal min As Double, ByVal max As Double)
            f_ActionName = name
            f_ActionValue = value
            f_ActionMin = min
            f_ActionMax = max
            f_Bended = True
        End Sub

#End Region

#Region " Properties "


        Private f_ActionName As String = String.Empty
        Public Property ActionName() As String
            Get
                Return f_ActionName
            End Get
            Set(value As String)
                f_ActionName = value
                NotifyPropertyChanged("ActionName")
            End Set
        End Property

        Private f_livePreview As Boolean = False
        ''' <summary>
        ''' EnableDisable the Live Update in the Preview View
        ''' </summary>
        Property LivePreview As Boolean
            Get
                Return f_livePreview
            End Get
            Set(value As Boolean)
                f_livePreview = value
            End Set
        End Property

        Private f_ActionValue As Double = 0
        Public Property ActionValue() As Double
            Get
                Return f_ActionValue
            End Get
            Set(value As Double)
                ' Assignments made while LivePreview is False are dropped without any notice.
                If LivePreview Then
                    ' Formatting with 0.00 and parsing back rounds to two decimals, e.g. 90.126
                    ' becomes 90.13. Both steps use the current culture, so the round trip
                    ' matches.
                    f_ActionValue = (Double.Parse(String.Format("{0:0.00}", value)))
                    NotifyPropertyChanged("ActionValue")
                    NotifyPropertyChanged("ActionValueLess")
                    NotifyPropertyChanged("ActionBended")
                End If
            End Set
        End Property

        Public ReadOnly Property ActionBended() As Double
            Get
                Return f_ActionValue
            End Get
        End Property

        ''' <summary>
        ''' Maps the value to a factor that starts at 1: 0 gives 1, 35 gives 2, and 180 gives about
        ''' 6.14.
        ''' </summary>
        Public ReadOnly Property ActionValueLess() As Double
            Get
                Return (f_ActionValue / 35) + 1
            End Get
        End Property

        Private f_ActionMin As Double = 0

        ''' <summary>
        ''' The ActionValue setter does not clamp against ActionMin or ActionMax.
        ''' </summary>
        Public Property ActionMin() As Double
            Get
                Return f_ActionMin
            End Get
            Set(value As Double)
                f_ActionMin = value
                NotifyPropertyChanged("ActionMin")
            End Set
        End Property

        Private f_ActionMax As Double = 0

        Public Property ActionMax() As Double
            Get
                Return f_ActionMax
            End Get
            Set(value As Double)
                f_ActionMax = value
                NotifyPropertyChanged("ActionMax")
            End Set
        End Property

        Private f_Bended As Boolean = False
        Public Property Bended() As Boolean
            Get
                Return f_Bended
            End Get
            Set(value As Boolean)
                f_Bended = value
                NotifyPropertyChanged("Bended")
            End Set
        End Property

#End Region

    End Class
End Namespace
