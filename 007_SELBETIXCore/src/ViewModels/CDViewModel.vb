' Holds the 3D view state for a CD model: two materials built from embedded image names,
' reflection, RfOp and shadow values kept in plain backing fields, a fixed camera start point and
' the two model angles. Each stored setter saves its value and then reports the change by name
' through NotifyPropertyChanged, so bindings must use these exact names. The angle setters act
' only while LivePreview is true. Otherwise the new value is dropped and no change is reported.
' Changing XAngleModel also drives TansformScaleShadow.
Imports System.Windows.Media.Media3D

Namespace ViewModels
    Public Class CDViewModel
        Inherits Model3dViewModel


        ''' <summary>
        ''' ImageToMaterial is called with the resource name on every read; nothing is cached in
        ''' this class.
        ''' </summary>
        Public ReadOnly Property CDCover As Material
            Get
                Return Me.ImageToMaterial("SELBETIX.View.CDCover2.png")
            End Get
        End Property


        Public ReadOnly Property Empty As Material
            Get
                Return Me.ImageToMaterial("SELBETIX.View.EmptyTran.png")
            End Get
        End Property

        Private f_ReflectionPosition As Point3D
        Public Overrides Property ReflectionPosition As Point3D
            Get
                Return f_ReflectionPosition
            End Get
            Set(value As Point3D)
                f_ReflectionPosition = value
                NotifyPropertyChanged("ReflectionPosition")
            End Set
        End Property
        Private f_ReflectionScale As Point3D
        Public Overrides Property ReflectionScale As Point3D
            Get
                Return f_ReflectionScale
            End Get
            Set(value As Point3D)
                f_ReflectionScale = value
                NotifyPropertyChanged("ReflectionScale")
            End Set
        End Property
        Private f_ReflectionRotate As Point3D
        Public Overrides Property ReflectionRotate As Point3D
            Get
                Return f_ReflectionRotate
            End Get
            Set(value As Point3D)
                f_ReflectionRotate = value
                NotifyPropertyChanged("ReflectionRotate")
            End Set
        End Property
        Private f_RfOpPosition As Point3D
        Public Overrides Property RfOpPosition As Point3D
            Get
                Return f_RfOpPosition
            End Get
            Set(value As Point3D)
                f_RfOpPosition = value
                NotifyPropertyChanged("RfOpPosition")
            End Set
        End Property
        Private f_RfOpScale As Point3D
        Public Overrides Property RfOpScale As Point3D
            Get
                Return f_RfOpScale
            End Get
            Set(value As Point3D)
                f_RfOpScale = value
                NotifyPropertyChanged("RfOpScale")
            End Set
        End Property
        ''' <summary>
        ''' Get Camera start position.
        ''' </summary>
        ''' <returns>returns new Point3D</returns>
        Public Overrides ReadOnly Property Camera_Start As Point3D
            Get
                ' A new Point3D is built on each read, so the start point cannot be changed
                ' through this property.
                Return New Point3D(0, 0, 1.04251)
            End Get

        End Property
        Private f_ShadowTransform As Double
        Public Overrides Property ShadowTransform As Double
            Get
                Return f_ShadowTransform
            End Get
            Set(value As Double)
                f_ShadowTransform = value
                NotifyPropertyChanged("ShadowTransform")
            End Set
        End Property
        Private f_shadowPosition As Point3D
        Public Overrides Property ShadowPosition As Point3D
            Get
                Return f_shadowPosition
            End Get
            Set(value As Point3D)
                f_shadowPosition = value
                NotifyPropertyChanged("ShadowPosition")
            End Set
        End Property

        Dim y_angle_model As Double
        Public Overrides Property YAngleModel As Double
            Get
                Return Me.y_angle_model
            End Get
            Set(value As Double)
                ' Outside live preview the angle is neither stored nor reported, so a bound
                ' control can show a value the model does not hold.
                If Me.LivePreview Then
                    Me.y_angle_model = value

                    NotifyPropertyChanged("YAngleModel")
                End If
            End Set
        End Property
        Dim x_angle_model As Double
        Public Overrides Property XAngleModel As Double
            Get
                Return Me.x_angle_model
            End Get
            Set(value As Double)
                If Me.LivePreview Then
                    Me.x_angle_model = value
                    ' Only angles from -90 up to but not including 0 give a shadow scale, and it
                    ' grows linearly with the tilt: -40 gives 0.2 and -90 gives 0.45. Zero,
                    ' positive angles and angles below -90 all give 0.
                    If value < 0 AndAlso value >= -90 Then
                        Me.TansformScaleShadow = -value / 200
                    Else
                        Me.TansformScaleShadow = 0
                    End If

                    ' Reported after TansformScaleShadow has been updated, so listeners see both
                    ' values from the same angle.
                    NotifyPropertyChanged("XAngleModel")
                End If

            End Set
        End Property
    End Class
End Namespace
