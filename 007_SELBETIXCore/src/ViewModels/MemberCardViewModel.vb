' Supplies the member-card values for a 3D preview view model: a fixed starting camera point,
' shadow and reflection placement, and model and camera angles. Each setter stores its value and
' raises a change notification under the property's name. Angle, skew and light setters act only
' while LivePreview is true. Otherwise the assignment is dropped without a notification. Accepted
' model angles and skew also update derived values (YOffset, XOffset, TansformScaleShadow,
' TansformSkewShadow), which therefore follow the last accepted input.
Imports System.Windows.Media.Media3D

Namespace ViewModels
    Public Class MemberCardViewModel
        Inherits Model3dViewModel


        Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
            Get
                ' The start point is built from fixed coordinates on every read, so it never
                ' reflects later camera changes.
                Return New Point3D(-0.012, -0.000773638, 1.04849)
            End Get
        End Property

        Dim f_shadowPosition As Point3D
        ''' <summary>
        ''' Shadow and reflection setters ignore LivePreview and do not compare with the old value,
        ''' so every assignment notifies, even one that repeats the current value.
        ''' </summary>
        Public Overrides Property ShadowPosition As Point3D
            Get
                Return f_shadowPosition
            End Get
            Set
                f_shadowPosition = value
                NotifyPropertyChanged("ShadowPosition")
            End Set
        End Property
        Dim skew_Shadow As Double
        Public Overrides Property SkewShadow As Double
            Get
                Return skew_Shadow
            End Get
            Set(ByVal value As Double)
                ' While LivePreview is false, neither skew_Shadow nor TansformSkewShadow changes
                ' and no notification is raised.
                If LivePreview Then
                    skew_Shadow = value
                    ' The derived skew is the magnitude over 150, so both directions give the same
                    ' value; for example -75 yields 0.5.
                    TansformSkewShadow = Math.Abs(value / 150)
                    NotifyPropertyChanged("SkewShadow")
                End If

            End Set
        End Property

        Dim f_ReflectionPosition As Point3D
        Public Overrides Property ReflectionPosition As Point3D
            Get
                Return f_ReflectionPosition
            End Get
            Set
                f_ReflectionPosition = value
                NotifyPropertyChanged("ReflectionPosition")
            End Set
        End Property

        Dim f_ReflectionScale As Point3D
        Public Overrides Property ReflectionScale As Point3D
            Get
                Return f_ReflectionScale
            End Get
            Set
                f_ReflectionScale = value
                NotifyPropertyChanged("ReflectionScale")
            End Set
        End Property

        Dim f_ReflectionRotate As Point3D
        Public Overrides Property ReflectionRotate As Point3D
            Get
                Return f_ReflectionRotate
            End Get
            Set
                f_ReflectionRotate = value
                NotifyPropertyChanged("ReflectionRotate")
            End Set
        End Property

        Dim f_RfOpPosition As Point3D
        Public Overrides Property RfOpPosition As Point3D
            Get
                Return f_RfOpPosition
            End Get
            Set
                f_RfOpPosition = value
                NotifyPropertyChanged("RfOpPosition")
            End Set
        End Property

        Dim f_RfOpScale As Point3D
        Public Overrides Property RfOpScale As Point3D
            Get
                Return f_RfOpScale
            End Get
            Set
                f_RfOpScale = value
                NotifyPropertyChanged("RfOpScale")
            End Set
        End Property

        Dim f_ShadowTransform As Double
        Public Overrides Property ShadowTransform As Double
            Get
                Return f_ShadowTransform
            End Get
            Set(ByVal value As Double)
                f_ShadowTransform = value
                NotifyPropertyChanged("ShadowTransform")
            End Set
        End Property


        Dim y_angle_model As Double
        Public Overrides Property YAngleModel As Double
            Get
                Return y_angle_model
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    y_angle_model = value
                    ' YOffset depends only on the magnitude, so left and right turns move it
                    ' alike. Each magnitude matches exactly one of the branches below.
                    If Math.Abs(value) <= 40 Then
                        YOffset = CalcValue(0, 40, 0, 0.2, Math.Abs(value))
                        XOffset = 0
                    End If
                    If Math.Abs(value) <= 90 AndAlso Math.Abs(value) > 40 Then
                        YOffset = CalcValue(40, 90, 0.2, 0, Math.Abs(value))
                        XOffset = CalcValue(40, 90, 0, 0.1, Math.Abs(value))
                        ' Only XOffset carries the sign. For example, -60 falls in this band with
                        ' magnitude 60, and the CalcValue result for XOffset is then negated.
                        If value < 0 Then
                            XOffset = XOffset * -1
                        End If
                    End If
                    ' Beyond 90, YOffset is pinned to 0 and CalcValue is given the band 90 to 125.
                    ' Nothing clamps the input, so magnitudes above 125 also reach CalcValue.
                    If Math.Abs(value) > 90 Then
                        YOffset = 0
                        XOffset = CalcValue(90, 125, 0.1, 0.15, Math.Abs(value))
                        If value < 0 Then
                            XOffset = XOffset * -1
                        End If
                    End If
                    NotifyPropertyChanged("YAngleModel")
                End If
            End Set
        End Property
        Dim x_angle_model As Double
        Public Overrides Property XAngleModel As Double
            Get
                Return x_angle_model
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    x_angle_model = value
                    ' Only angles from 0 down to -90 give a shadow scale. The starting angle -67
                    ' gives 67 / 250 = 0.268, while 10 or -100 give 0.
                    If value <= 0 And value >= -90 Then
                        TansformScaleShadow = -value / 250
                    Else
                        TansformScaleShadow = 0
                    End If
                    NotifyPropertyChanged("XAngleModel")
                End If
            End Set
        End Property
        ''' <summary>
        ''' The ToStart methods assign through the setters, so while LivePreview is false these
        ''' resets change nothing and raise no notification.
        ''' </summary>
        Public Overrides Sub ToStartXModelRotationg()
            XAngleModel = -67
        End Sub
        Public Overrides Sub ToStartXCameraRotationg()
            XAngleCamera = -28
        End Sub
        Public Overrides Sub ToStartYCameraRotationg()
            YAngleCamera = -83
        End Sub
        Public Overrides Sub ToStartZCameraRotationg()
            ZAngleCamera = -28
        End Sub
        Dim x_angle_camera As Double
        Public Overrides Property XAngleCamera As Double
            Get
                Return x_angle_camera
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    x_angle_camera = value
                    NotifyPropertyChanged("XAngleCamera")
                End If
            End Set
        End Property
        Dim y_angle_camera As Double
        Public Overrides Property YAngleCamera As Double
            Get
                Return y_angle_camera
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    y_angle_camera = value
                    NotifyPropertyChanged("YAngleCamera")
                End If
            End Set
        End Property
        Dim z_angle_camera As Double
        Public Overrides Property ZAngleCamera As Double
            Get
                Return z_angle_camera
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    z_angle_camera = value
                    NotifyPropertyChanged("ZAngleCamera")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Backs YLightCamera; ToStartYCameraLight does not write it.
        ''' </summary>
        Dim y_light_camera As Double
        Public Overrides Sub ToStartYCameraLight()
            ' The light vector keeps the current XLightCamera and ZLightCamera and sets only its Y
            ' component to 2.6. This bypasses the LivePreview check in the YLightCamera setter.
            CameraLight = New Vector3D(XLightCamera, 2.6, ZLightCamera)
            Center = 500
        End Sub
        Public Overrides Property YLightCamera As Double
            Get
                Return y_light_camera
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    y_light_camera = value
                    NotifyPropertyChanged("YLightCamera")
                End If
            End Set
        End Property
    End Class
End Namespace
