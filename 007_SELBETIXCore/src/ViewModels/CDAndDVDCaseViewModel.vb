' Holds the view state of an opening CD or DVD case model. Material properties supply the
' textures, two ModelAction objects describe its moving parts, and the angle setters derive shadow
' and offset values from the model's rotation. FirstAction, SecondAction and the action list share
' the same ModelAction instances, so changing an action through the list also changes what the
' properties return. PanelWidth depends on SecondAction and is announced whenever ActionList is
' read, which lets bindings refresh it. The angle setters do nothing while LivePreview is false.
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.Helpers.MathHelper

Namespace ViewModels
Public Class CDAndDVDCaseViewModel
    Inherits Model3dViewModel

    Private f_ShadowTransform As Double


    ''' <summary>
    ''' Every read calls ImageToMaterial with the embedded resource name again; nothing is cached in
    ''' this class.
    ''' </summary>
    Public ReadOnly Property CDLeftFase As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDLeftFase.png")
        End Get
    End Property

    Public ReadOnly Property CDRightFase As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDRightFase.png")
        End Get
    End Property

    Public ReadOnly Property CDRightSide As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDRightSide.png")
        End Get
    End Property

    Public ReadOnly Property CDCover As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDCover.png")
        End Get
    End Property

    Public ReadOnly Property CDLeftSide As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDLeftSide.png")
        End Get
    End Property

    Public ReadOnly Property CDCenterSide As Material
        Get
            Return ImageToMaterial("SELBETIX.View.CDCenterSide.png")
        End Get
    End Property

    Public ReadOnly Property Empty As Material
        Get
            Return ImageToMaterial("SELBETIX.View.EmptyTran.png")
        End Get
    End Property

    Public ReadOnly Property EmptyCD As Material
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

    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            ' A new point with fixed coordinates is returned on each read, so the camera start
            ' cannot be changed on this model.
            Return New Point3D(0, 0, 1.04251)
        End Get
    End Property

    Private f_firstAction As New ModelAction("CD Out/In", 0, 0, 0.5)

    Public Property FirstAction As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property


    Private  y_offset As Double
    Public Overrides Property YOffset As Double
        Get
            ' The stored value is returned negated, so setting 0.3 reads back as -0.3.
            Return -y_offset
        End Get
        Set(value As Double)

            y_offset=value
            NotifyPropertyChanged("YOffset")
          
        End Set
    End Property

    Private f_secondAction As New ModelAction("Open/Close", 0, 0, 180)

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
    ''' Field initializers run in declaration order, so both actions already exist here and the list
    ''' holds those same two objects.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction) From {f_firstAction, f_secondAction}

    Public Overrides Property ActionList As List(Of ModelAction)
        Get
            ' Raised on every read so that anything bound to PanelWidth recomputes it from the
            ' current SecondAction value.
            NotifyPropertyChanged("PanelWidth")
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            f_actionList = value
            ' The new list must hold at least two actions, because Item(1) throws
            ' ArgumentOutOfRangeException on a shorter one.
            FirstAction = f_actionList.Item(0)
            SecondAction = f_actionList.Item(1)
            NotifyPropertyChanged("ActionList")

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

    Dim f_ShadowRotateZ As Double

    Property ShadowRotateX As Double
        Get
            Return f_ShadowRotateZ
        End Get
        Set(ByVal value As Double)
            f_ShadowRotateZ = value
            NotifyPropertyChanged("ShadowRotateX")
        End Set
    End Property

    ReadOnly Property PanelWidth As Double
        Get
            ' Narrows linearly as the second action's value grows: 0 gives 200, 100 gives 167.5
            ' and 180 gives 141.5.
            Return 200 - (SecondAction.ActionValue * 0.325)
        End Get

    End Property


    Private f_ReflectionPosition As Point3D
    Public Overrides Property ReflectionPosition As Point3D
        Get
            Return f_ReflectionPosition
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionPosition = value
            NotifyPropertyChanged("ReflectionPosition")
        End Set
    End Property

    Private f_ReflectionScale As Point3D

    Public Overrides Property ReflectionScale As Point3D
        Get
            Return f_ReflectionScale
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionScale = value
            NotifyPropertyChanged("ReflectionScale")
        End Set
    End Property

    Private f_ReflectionRotate As Point3D
    Public Overrides Property ReflectionRotate As Point3D
        Get
            Return f_ReflectionRotate
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionRotate = value
            NotifyPropertyChanged("ReflectionRotate")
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

    Private f_RfOpScale As Point3D
    Public Overrides Property RfOpScale As Point3D
        Get
            Return f_RfOpScale
        End Get
        Set(ByVal value As Point3D)
            f_RfOpScale = value
            NotifyPropertyChanged("RfOpScale")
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
                ' Only tilts between -90 and 0 produce a shadow scale, and it grows with the tilt:
                ' -50 gives 0.2 and -90 gives 0.36. Any other angle sets it to 0. ZAngleModel also
                ' writes TansformScaleShadow, so whichever of the two setters runs later wins.
                If (Value <= 0 AndAlso Value >= -90) Then
                    TansformScaleShadow = -Value / 250
                Else
                    TansformScaleShadow = 0
                End If
                NotifyPropertyChanged("XAngleModel")
            End If
        End Set
    End Property

    Private y_angle_model As Double
    ''' <summary>
    '''Y angle model
    ''' </summary>
    Public Overrides Property YAngleModel As Double
        Get
            Return y_angle_model
        End Get
        Set(ByVal Value As Double)
            If LivePreview Then
                y_angle_model = Value

                ' Within ±85 degrees the offsets keep whatever values they had. Beyond that,
                ' YOffset is cleared and XOffset comes from CalcValue, called with the 85 to 180
                ' range, the targets 0 and -0.55, and the angle's magnitude. A negative angle
                ' flips the sign, so -120 gives the negation of what 120 gives.
                If Math.Abs(value) > 85 Then
                    YOffset = 0
                    XOffset = CalcValue(85, 180, 0, -0.55, Math.Abs(value))
                    If value < 0 Then XOffset *= -1

                End If
                NotifyPropertyChanged("YAngleModel")
            End If
        End Set
    End Property
    Private z_angle_model As Double

    ''' <summary>
    ''' Z angle
    ''' </summary>
    Public Overrides Property ZAngleModel As Double
        Get
            Return z_angle_model
        End Get
        Set(ByVal Value As Double)
            If LivePreview Then
                ' Uses the magnitude, so -50 and 50 both give 0.2; unlike XAngleModel, there is no
                ' range check.
                TansformScaleShadow = Math.Abs(Value / 250)
                z_angle_model = Value
                NotifyPropertyChanged("ZAngleModel")
            End If
        End Set
    End Property
End Class
End Namespace
