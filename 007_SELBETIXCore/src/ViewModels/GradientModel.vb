' Builds a LinearGradientBrush from two colours and either a start and end point or an angle, and
' exposes it as ResultBrush. Colour changes rebuild the brush, angle changes rebuild it only in
' Angle mode, and the Angle setter and Horizontal or Vertical set to True rebuild it too; setting
' StartPoint or EndPoint alone leaves ResultBrush unchanged. Each setter notifies bindings and
' raises ChangeValue.
Imports System.Windows.Media

Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals

Imports SELBETIX.Core.Windows
Namespace ViewModels
Namespace ToolsModels
Public Class GradientModel
    Inherits ToolModel

#Region " Events "

    Public Event ChangeValue As EventHandler

#End Region

#Region " Fields "

    Private _resultBrush As Brush
    Private _startColor As Color
    Private _endColor As Color
    Private _grAngle As Double
    Private _horizontal As Boolean
    Private _vertical As Boolean
    Private _angle As Boolean

    Private _startPoint As System.Windows.Point
    Private _endPoint As System.Windows.Point

#End Region

#Region " Constructors "
    ''' <summary>
    ''' The order matters: first the points and a first brush, then Vertical = True sets the same
    ''' points and rebuilds; the 45-degree default goes straight into the field, so it raises no
    ''' notification and, with Angle still False, does not affect the brush.
    ''' </summary>
    Public Sub New()
        StartPoint = New System.Windows.Point(0, 0.5)
        EndPoint = New System.Windows.Point(1, 0.5)
        Call UpdateResultBrush()
        Vertical = True
        _grAngle = 45


    End Sub
#End Region

#Region " Properties "

    Public Property ResultBrush As Brush
        Get
            Return _resultBrush
        End Get
        Set(ByVal value As Brush)


            _resultBrush = value
            NotifyPropertyChanged("ResultBrush")
            ' Raised after every brush rebuild, so one colour change produces two ChangeValue
            ' events: the colour setter's own, then this one.
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property EndPoint As System.Windows.Point
        Get
            Return _endPoint
        End Get
        Set(value As System.Windows.Point)
            _endPoint = value
            NotifyPropertyChanged("EndPoint")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)

        End Set
    End Property

    Public Property StartPoint As System.Windows.Point
        Get
            Return _startPoint
        End Get
        Set(value As System.Windows.Point)
            _startPoint = value
            NotifyPropertyChanged("StartPoint")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)


        End Set
    End Property


    Public Property StartColor As Color
        Get
            Return _startColor
        End Get
        Set(value As Color)
            _startColor = value
            NotifyPropertyChanged("StartColor")
            ' ChangeValue fires before the rebuild below, so a handler that reads ResultBrush at
            ' that moment still sees the previous brush.
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
            Call UpdateResultBrush()

        End Set
    End Property


    Public Property EndColor As Color
        Get

            Return _endColor
        End Get
        Set(value As Color)
            _endColor = value
            NotifyPropertyChanged("EndColor")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
            Call UpdateResultBrush()

        End Set
    End Property

    Public Property GrAngle As Double
        Get
            Return _grAngle
        End Get
        Set(value As Double)

            _grAngle = value
            NotifyPropertyChanged("GrAngle")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
            ' The angle reaches the brush only in Angle mode; with Angle True, setting 90 builds
            ' LinearGradientBrush(StartColor, EndColor, 90).
            If Angle = True Then
                Call UpdateResultBrush()
            End If

        End Set
    End Property

    Public Property Horizontal As Boolean
        Get
            Return _horizontal
        End Get
        Set(value As Boolean)
            _horizontal = value

            ' False only stores the flag; True moves the points to (0.5, 0) and (0.5, 1), which in
            ' relative coordinates runs the colours from the top edge to the bottom edge, and
            ' raises ChangeValue four times: StartPoint, EndPoint, ResultBrush, then this setter.
            If value Then
                Me.StartPoint = New System.Windows.Point(0.5, 0)
                Me.EndPoint = New System.Windows.Point(0.5, 1)
                Call UpdateResultBrush()
            End If

            NotifyPropertyChanged("Horizontal")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property Vertical As Boolean
        Get
            Return _vertical
        End Get
        Set(value As Boolean)
            _vertical = value

            ' The points (0, 0.5) and (1, 0.5) run the colours from the left edge to the right
            ' edge; Horizontal and Angle are not cleared, and while Angle is True the rebuilt
            ' brush still uses GrAngle.
            If value = True Then
                Me.StartPoint = New System.Windows.Point(0, 0.5)
                Me.EndPoint = New System.Windows.Point(1, 0.5)
                Call UpdateResultBrush()
            End If
            NotifyPropertyChanged("Vertical")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

    Public Property Angle As Boolean
        Get
            Return _angle
        End Get
        Set(value As Boolean)
            _angle = value

            Call UpdateResultBrush()

            NotifyPropertyChanged("Angle")
            RaiseEvent ChangeValue(Me, System.EventArgs.Empty)
        End Set
    End Property

#End Region

#Region " Methods "

    Private Sub UpdateResultBrush()
        If Angle Then
            ResultBrush = New LinearGradientBrush(StartColor, EndColor, GrAngle)
        Else
            ResultBrush = New LinearGradientBrush(StartColor, EndColor, StartPoint, EndPoint)
        End If


    End Sub

#End Region

End Class
End Namespace
End Namespace
