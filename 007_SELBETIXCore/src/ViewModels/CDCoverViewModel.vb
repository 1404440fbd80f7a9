' Holds the view state of a CD cover model with a lid and a tray. Material properties supply the
' textures, two ModelAction objects describe the moving parts, and the angle setters derive the
' shadow scale and X/Y offsets from the model's rotation. The action list is built from the same
' two ModelAction instances that FirstAction and SecondAction return. Its setter repoints both
' properties to the first two elements of a new list. The angle setters change nothing while
' LivePreview is false.
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.Helpers.MathHelper

Namespace ViewModels
Public Class CDCoverViewModel
    Inherits Model3dViewModel

    Private f_ShadowTransform As Double
    Public ReadOnly Property CDSpline As Material
        Get
            ' Each read calls ImageToMaterial again with the embedded resource name; no material
            ' is cached here.
            Return ImageToMaterial("SELBETIX.View.CDSpline.png")
        End Get
    End Property

    Public ReadOnly Property CDBox As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDBox.png")
        End Get
    End Property

    Public ReadOnly Property CDPlast As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDPlast.png")
        End Get
    End Property

    Public ReadOnly Property CDBackSide As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CD_BackSide.png")
        End Get
    End Property

    Public ReadOnly Property Empty As Material
        Get
            Return ImageToMaterial("SELBETIX.View.EmptyCD.png")
        End Get
    End Property

    Public Overrides Property ShadowTransform As Double
        Get
            Return f_ShadowTransform
        End Get
        Set(ByVal value As Double)
            f_ShadowTransform = value
            NotifyPropertyChanged("ShadowTransform")
        End Set
    End Property

    Dim f_shadowPosition As Point3D

    Public Overrides Property ShadowPosition As Point3D
        Get
            Return f_shadowPosition
        End Get
        Set(ByVal value As Point3D)
            f_shadowPosition = value
            NotifyPropertyChanged("ShadowPosition")
        End Set
    End Property

    Dim f_AngelX As Double
    Public Overrides Property ShadowAngelX As Double
        Get
            Return f_AngelX
        End Get
        Set(ByVal value As Double)
            f_AngelX = value
            NotifyPropertyChanged("ShadowAngelX")
        End Set
    End Property

    Dim f_ReflectionPosition As Point3D
    Public Overrides Property ReflectionPosition As Point3D
        Get
            Return f_ReflectionPosition
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionPosition = value
            NotifyPropertyChanged("ReflectionPosition")
        End Set
    End Property

    Private f_RfOpPosition As Point3D
    Public Overrides Property RfOpPosition As Point3D
        Get
            Return f_RfOpPosition
        End Get
        Set(ByVal value As Point3D)
            f_RfOpPosition = value
            NotifyPropertyChanged("RfOpPosition")
        End Set
    End Property

    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            ' A fresh point with fixed coordinates is returned on every read, and the value cannot
            ' be set.
            Return New Point3D(0.23, -1.66, 0.016)
        End Get
    End Property

    Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)

    Public Property FirstAction As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property

    Private f_secondAction As New ModelAction("Tray Open/Close", 0, 0, 180)

    Public Property SecondAction As ModelAction
        Get
            Return f_secondAction
        End Get
        Set(ByVal value As ModelAction)
            f_secondAction = value
            NotifyPropertyChanged("SecondAction")
        End Set
    End Property

    ''' <summary>
    ''' Declared after both action fields, so their initializers have already run and the list holds
    ''' the same two objects.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction) From {f_firstAction, f_secondAction}
    Public Overrides Property ActionList As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            f_actionList = value
            ' The new list needs at least two elements, because Item(1) throws
            ' ArgumentOutOfRangeException otherwise.
            FirstAction = f_actionList.Item(0)
            SecondAction = f_actionList.Item(1)
            NotifyPropertyChanged("ActionList")
        End Set
    End Property

    Private x_angle_model As Double

    ''' <summary>
    '''X angle
    ''' </summary>
    Public Overrides Property XAngleModel As Double
        Get
            Return x_angle_model
        End Get
        Set(ByVal Value As Double)
            If LivePreview Then
                x_angle_model = Value
                ' Same rule as the case model but with a divisor of 200: -50 gives 0.25, -90 gives
                ' 0.45, and angles outside -90..0 give 0.
                If (Value <= 0 AndAlso Value >= -90) Then
                    TansformScaleShadow = -Value / 200
                Else
                    TansformScaleShadow = 0
                End If
                NotifyPropertyChanged("XAngleModel")
            End If
        End Set
    End Property

    Private y_angle_model As Double

    ''' <summary>
    '''Y angle
    ''' </summary>
    Public Overrides Property YAngleModel As Double
        Get
            Return y_angle_model
        End Get
        Set(ByVal Value As Double)
            If LivePreview Then
                y_angle_model = Value
                ' There are three separate bands. Between 0 and 90 both offsets are computed,
                ' above 90 only YOffset is computed, and below -90 YOffset is computed and XOffset
                ' is cleared. Angles from -90 up to 0, and exactly 90, leave both offsets as they
                ' were.
                If value < 90 AndAlso value > 0 Then
                    XOffset = CalcValue(0, 90, 0, -0.7, Math.Abs(value))
                    ' The Y offset uses the 0 to 45 range with targets 0 and 0.24, while X uses 0
                    ' to 90. Both calls pass the angle's magnitude to CalcValue, which equals the
                    ' angle here since it is positive.
                    YOffset = CalcValue(0, 45, 0, 0.24, Math.Abs(value))
                End If
                If Value > 90 Then
                    YOffset = CalcValue(90, 180, 0.24, -0.24, Math.Abs(value))

                End If

                If value < - 90 Then
                    ' Passes the signed angle with a range from -90 to -180, unlike the other
                    ' calls, which use magnitudes.
                    YOffset = CalcValue(-90, -180, 0, -0.24, value)
                    XOffset = 0
                End If
                NotifyPropertyChanged("YAngleModel")
            End If
        End Set
    End Property
End Class
End Namespace
