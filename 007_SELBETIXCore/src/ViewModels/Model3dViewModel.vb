' Holds the bindable state of a 3D preview of a model with front, spine, back and top faces: face
' materials, scale, offsets, model and camera angles, camera light, shadow and reflection
' settings, each announced through NotifyPropertyChanged from BaseViewModel. Most numeric setters
' are gated by LivePreview, and while it is False they drop the value and raise nothing, so
' LivePreview must be on before AddModelProperty or any reset method writes them. Several setters
' derive other values: model angles drive the shadow scale, the shadow skew and the X/Y offsets,
' and the Z light component drives Center. The camera and light vectors are kept in step with
' their per-axis fields. Each reflection setter switches ReflectionVisible off and on around its
' write, and LivePreview is passed on to every ModelAction in ActionList.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.BusinessLogic
Imports SELBETIX.Core.ViewModels.PreviewModel

Namespace ViewModels

''' <summary>
''' Members marked Overridable let a derived preview variant change how a face or value is handled,
''' and CopyFaces is Protected so such a variant can take over another's faces.
''' </summary>
Public Class Model3dViewModel
    Inherits BaseViewModel

    ''' <summary>
    ''' A new model starts at scale 1 with its camera at Camera_Start, and its shadow at the
    ''' strength and fuzziness the shadow panel's reset buttons give, so the preview shows it
    ''' before any settings are applied. The gated setters are passed with the field alone.
    ''' </summary>
    Public Sub New()
        ' Writing the field rather than LivePreview raises no LivePreview change and leaves
        ' ActionList, still the empty list here, untouched.
        f_livePreview = True
        XScaling = 1
        YScaling = 1
        ZScaling = 1
        ' CameraPosition also fills the three per-axis camera fields, so XCameraPositon,
        ' YCameraPositon and ZCameraPositon read the start point from the outset.
        CameraPosition = Camera_Start
        ShadowOpasity = 0.2
        ShadowFuzziness = 20
        ' From here the gate is closed: scaling, offset, angle, camera, light and gated shadow
        ' setters ignore writes until LivePreview is set True.
        f_livePreview = False
    End Sub

    Private f_bfront As Material
    Public Property BendFront As Material
        Get
            Return f_bfront
        End Get
        Set(value As Material)
            ' Reference comparison: assigning the same Material instance raises nothing, while an
            ' equal but distinct instance is stored and raised; the other Material and ImageSource
            ' setters below follow the same rule.
            If f_bfront IsNot value Then
                f_bfront = value
                NotifyPropertyChanged("BendFront")
            End If
        End Set
    End Property

    Private f_bspine As Material
    Public Property BendSpine As Material
        Get
            Return f_bspine
        End Get
        Set(value As Material)
            If f_bspine IsNot value Then
                f_bspine = value
                NotifyPropertyChanged("BendSpine")
            End If
        End Set
    End Property

    Private f_front As Material
    Public Overridable Property Front As Material
        Get
            Return f_front
        End Get
        Set(value As Material)
            If f_front IsNot value Then
                f_front = value
                NotifyPropertyChanged("Front")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Built anew on each read from FrontImage, which must hold a CroppedBitmap for the Width read
    ''' to succeed. The crop is taken from that bitmap's own Source, so the rectangle is in the
    ''' source's coordinates, not relative to the earlier crop. For a 600 by 800 FrontImage the
    ''' rectangle starts at 0,80 with size 419 by 640.
    ''' </summary>
    Public ReadOnly Property Front1 As Material
        Get
            Dim frontBitmap As CroppedBitmap = TryCast(FrontImage, CroppedBitmap)
            ' Width and Height are in device-independent units, which equal pixels only at 96 dpi;
            ' CInt rounds them to whole numbers for Int32Rect.
            Dim cropRect As New System.Windows.Int32Rect(0, 80, CInt(frontBitmap.Width - 181), CInt(frontBitmap.Height - 160))
            Dim ncroppedImage As CroppedBitmap = New CroppedBitmap(frontBitmap.Source, cropRect)
            Dim m As New DiffuseMaterial()
            Dim ib As New ImageBrush()
            ib.ImageSource = ncroppedImage
            m.Brush = ib
            Return m
        End Get
    End Property

    ''' <summary>
    ''' Same as Front1 but keeps the full width and trims 40 at the top and 40 at the bottom of the
    ''' source: a 600 by 800 FrontImage gives a rectangle at 0,40 of 600 by 720.
    ''' </summary>
    Public ReadOnly Property Front2 As Material
        Get
            Dim frontBitmap As CroppedBitmap = TryCast(FrontImage, CroppedBitmap)
            Dim cropRect As New System.Windows.Int32Rect(0, 40, CInt(frontBitmap.Width), CInt(frontBitmap.Height - 80))
            Dim ncroppedImage As CroppedBitmap = New CroppedBitmap(frontBitmap.Source, cropRect)
            Dim m As New DiffuseMaterial()
            Dim ib As New ImageBrush()
            ib.ImageSource = ncroppedImage
            m.Brush = ib
            Return m
        End Get
    End Property

    ''' <summary>
    ''' Turns the whole FrontImage a quarter turn counterclockwise, since positive RotateTransform
    ''' angles turn clockwise in WPF; width and height swap. No crop is applied.
    ''' </summary>
    Public ReadOnly Property Front3 As Material
        Get
            Dim frontBitmap As CroppedBitmap = TryCast(FrontImage, CroppedBitmap)
            Dim transgroup As New TransformGroup()
            transgroup.Children.Add(New RotateTransform(-90))
            Dim rotatedBitmap As TransformedBitmap = New TransformedBitmap(frontBitmap, transgroup)
            Dim m As New DiffuseMaterial()
            Dim ib As New ImageBrush()
            ib.ImageSource = rotatedBitmap
            m.Brush = ib
            Return m
        End Get
    End Property

    ''' <summary>
    ''' ScaleTransform(1, -1) mirrors the image top to bottom with no crop. Front1 to Front4 raise
    ''' no change of their own, so a new FrontImage reaches their bindings only when they are read
    ''' again.
    ''' </summary>
    Public ReadOnly Property Front4 As Material
        Get
            Dim frontBitmap As CroppedBitmap = TryCast(FrontImage, CroppedBitmap)
            Dim transgroup As New TransformGroup()

            transgroup.Children.Add(New ScaleTransform(1, -1))

            Dim transformBmp As New TransformedBitmap(frontBitmap, transgroup)
            Dim m As New DiffuseMaterial()
            Dim ib As New ImageBrush()
            ib.ImageSource = transformBmp
            m.Brush = ib
            Return m
        End Get
    End Property
    Private f_frontImage As ImageSource
    Public Property FrontImage As ImageSource
        Get
            Return f_frontImage
        End Get
        Set(value As ImageSource)
            If f_frontImage IsNot value Then
                f_frontImage = value
                NotifyPropertyChanged("FrontImage")
            End If
        End Set
    End Property

    Private f_spine As Material
    Public Overridable Property Spine As Material
        Get
            Return f_spine
        End Get
        Set(value As Material)
            If f_spine IsNot value Then
                f_spine = value
                NotifyPropertyChanged("Spine")
            End If
        End Set
    End Property

    Private f_back As Material
    Public Property Back As Material
        Get
            Return f_back
        End Get
        Set(value As Material)
            If f_back IsNot value Then
                f_back = value
                NotifyPropertyChanged("Back")
            End If
        End Set
    End Property

    Private f_top As Material
    Public Property Top As Material
        Get
            Return f_top
        End Get
        Set(value As Material)
            If f_top IsNot value Then
                f_top = value
                NotifyPropertyChanged("Top")
            End If
        End Set
    End Property

    Private c_top As Color
    Public Property TopColor As Color
        Get
            Return c_top
        End Get
        Set(value As Color)
            ' Colour setters raise on every write, even when the value is unchanged, unlike the
            ' Material setters above.
            c_top = value
            NotifyPropertyChanged("TopColor")
        End Set
    End Property

    Private c_bottom As Color
    Public Property BottomColor As Color
        Get
            Return c_bottom
        End Get
        Set(value As Color)
            c_bottom = value
            NotifyPropertyChanged("BottomColor")
        End Set
    End Property

    Private c_spine As Color
    Public Property SpineColor As Color
        Get
            Return c_spine
        End Get
        Set(value As Color)
            c_spine = value
            NotifyPropertyChanged("SpineColor")
        End Set
    End Property

    Private c_spineSecond As Color
    Public Property SpineSecondColor As Color
        Get
            Return c_spineSecond
        End Get
        Set(value As Color)
            c_spineSecond = value
            NotifyPropertyChanged("SpineSecondColor")
        End Set
    End Property

    ''' <summary>
    ''' With LockScale on, resetting one axis resets all three, because the scaling setters spread
    ''' the value; the reset is ignored while LivePreview is off.
    ''' </summary>
    Public Overridable Sub ToStartScalingX()
        XScaling = 1
    End Sub

    Public Overridable Sub ToStartScalingY()
        YScaling = 1
    End Sub

    Public Overridable Sub ToStartScalingZ()
        ZScaling = 1
    End Sub

    Private f_LockScale As Boolean
    ''' <summary>
    ''' Read by the three scaling setters at the moment of each write; turning it on does not make
    ''' scales that already differ equal.
    ''' </summary>
    Public Property LockScale As Boolean
        Get
            Return f_LockScale
        End Get
        Set(value As Boolean)
            f_LockScale = value
            NotifyPropertyChanged("LockScale")
        End Set
    End Property


    Private x_scaling As Double
    Public Overridable Property XScaling As Double
        Get
            Return x_scaling
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_scaling = value
                ' Locked axes are written through their fields, not their setters, so the setters
                ' don't call one another back and forth, and each partner axis is raised
                ' explicitly instead.
                If LockScale Then
                    y_scaling = value
                    z_scaling = value
                    NotifyPropertyChanged("YScaling")
                    NotifyPropertyChanged("ZScaling")
                End If
                NotifyPropertyChanged("XScaling")
            End If
        End Set
    End Property

    Private y_scaling As Double
    Public Overridable Property YScaling As Double
        Get
            Return y_scaling
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_scaling = value
                If LockScale Then
                    x_scaling = value
                    z_scaling = value
                    NotifyPropertyChanged("XScaling")
                    NotifyPropertyChanged("ZScaling")
                End If
                NotifyPropertyChanged("YScaling")
            End If
        End Set
    End Property

    Private z_scaling As Double
    Public Overridable Property ZScaling As Double
        Get
            Return z_scaling
        End Get
        Set(value As Double)
            If LivePreview = True Then
                ' With LockScale on, only values up to 2 are applied, and then to all three axes
                ' at once; a larger value leaves every scale as it was, yet ZScaling is still
                ' raised below.
                If LockScale AndAlso value <= 2 Then
                    y_scaling = value
                    x_scaling = value
                    z_scaling = value
                    NotifyPropertyChanged("YScaling")
                    NotifyPropertyChanged("XScaling")
                End If

                ' Unlocked, Z takes any value and X and Y are untouched.
                If LockScale = False Then
                    z_scaling = value
                End If

                NotifyPropertyChanged("ZScaling")
            End If
        End Set
    End Property

    Private x_offset As Double
    ''' <summary>
    ''' XOffset and YOffset are also written by YAngleModel, so a later model Y angle replaces a
    ''' value set here; ZOffset has no such link.
    ''' </summary>
    Public Overridable Property XOffset As Double
        Get
            Return x_offset
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_offset = value
                NotifyPropertyChanged("XOffset")
            End If
        End Set
    End Property

    Private y_offset As Double
    Public Overridable Property YOffset As Double
        Get
            Return y_offset
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_offset = value
                NotifyPropertyChanged("YOffset")
            End If
        End Set
    End Property

    Private z_offset As Double
    Public Overridable Property ZOffset As Double
        Get
            Return z_offset
        End Get
        Set(value As Double)
            If LivePreview = True Then
                z_offset = value
                NotifyPropertyChanged("ZOffset")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a new Point3D on each read; the ToStart camera methods copy one axis from it and
    ''' leave the other two where they are.
    ''' </summary>
    Public Overridable ReadOnly Property Camera_Start As Point3D
        Get
            Return New Point3D(0, -1.88709, 4.19019E-16)
        End Get
    End Property

    Public Overridable Sub ToStartXCameraPosition()
        XCameraPositon = Camera_Start.X
    End Sub

    Public Overridable Sub ToStartYCameraPosition()
        YCameraPositon = Camera_Start.Y
    End Sub

    Public Overridable Sub ToStartZCameraPosition()
        ZCameraPositon = Camera_Start.Z
    End Sub

    Private f_LookDirection As Point3D
    ''' <summary>
    ''' LookDirection and UpDirection are not gated by LivePreview, unlike CameraPosition.
    ''' </summary>
    Public Overridable Property LookDirection As Point3D
        Get
            Return f_LookDirection
        End Get
        Set(value As Point3D)
            f_LookDirection = value
            NotifyPropertyChanged("LookDirection")
        End Set
    End Property

    Private f_UpDirection As Point3D
    Public Overridable Property UpDirection As Point3D
        Get
            Return f_UpDirection
        End Get
        Set(value As Point3D)
            f_UpDirection = value
            NotifyPropertyChanged("UpDirection")
        End Set
    End Property

    Private camera_position As Point3D
    Public Overridable Property CameraPosition As Point3D
        Get
            Return camera_position
        End Get
        Set(value As Point3D)
            If LivePreview = True Then
                ' The per-axis fields are written directly, so the three axis properties stay in
                ' step without their setters running and without raising their own names.
                camera_position = value
                x_cameraPositon = camera_position.X
                y_cameraPositon = camera_position.Y
                z_cameraPositon = camera_position.Z
                NotifyPropertyChanged("CameraPosition")
            End If
        End Set
    End Property

    Private x_cameraPositon As Double
    Public Overridable Property XCameraPositon As Double
        Get
            Return x_cameraPositon
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_cameraPositon = value
                ' Rebuilds the point from the current Y and Z and passes it through
                ' CameraPosition, which writes x_cameraPositon again with the same value; one
                ' write therefore raises both CameraPosition and XCameraPositon.
                CameraPosition = New Point3D(x_cameraPositon, camera_position.Y, camera_position.Z)
                NotifyPropertyChanged("XCameraPositon")
            End If
        End Set
    End Property


    Private y_cameraPositon As Double
    Public Overridable Property YCameraPositon As Double
        Get
            Return y_cameraPositon
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_cameraPositon = value
                CameraPosition = New Point3D(camera_position.X, y_cameraPositon, camera_position.Z)
                NotifyPropertyChanged("YCameraPositon")
            End If
        End Set
    End Property


    Private z_cameraPositon As Double
    Public Overridable Property ZCameraPositon As Double
        Get
            Return z_cameraPositon
        End Get
        Set(value As Double)
            If LivePreview = True Then
                z_cameraPositon = value
                CameraPosition = New Point3D(camera_position.X, camera_position.Y, z_cameraPositon)
                NotifyPropertyChanged("ZCameraPositon")
            End If
        End Set
    End Property


    ''' <summary>
    ''' ShadowVisible, ShadowPosition, the shadow angles and ShadowTransform are plain values,
    ''' stored and raised whatever LivePreview holds.
    ''' </summary>
    Private f_ShadowVisible As Boolean
    Public Property ShadowVisible As Boolean
        Get
            Return f_ShadowVisible
        End Get
        Set(value As Boolean)
            f_ShadowVisible = value
            NotifyPropertyChanged("ShadowVisible")
        End Set
    End Property

    Private f_shadowPosition As Point3D
    Public Overridable Property ShadowPosition As Point3D
        Get
            Return f_shadowPosition
        End Get
        Set(value As Point3D)
            f_shadowPosition = value
            NotifyPropertyChanged("ShadowPosition")
        End Set
    End Property


    Private f_AngelX As Double
    Public Overridable Property ShadowAngelX As Double
        Get
            Return f_AngelX
        End Get
        Set(value As Double)
            f_AngelX = value
            NotifyPropertyChanged("ShadowAngelX")
        End Set
    End Property
    Private f_ShadowTransform As Double
    Public Overridable Property ShadowTransform As Double
        Get
            Return f_ShadowTransform
        End Get
        Set(value As Double)
            f_ShadowTransform = value
            NotifyPropertyChanged("ShadowTransform")
        End Set
    End Property
    Private f_AngelY As Double
    Public Overridable Property ShadowAngelY As Double
        Get
            Return f_AngelY
        End Get
        Set(value As Double)
            f_AngelY = value
            NotifyPropertyChanged("ShadowAngelY")
        End Set
    End Property

    Private f_AngelZ As Double
    Public Overridable Property ShadowAngelZ As Double
        Get
            Return f_AngelZ
        End Get
        Set(value As Double)
            f_AngelZ = value
            NotifyPropertyChanged("ShadowAngelZ")
        End Set
    End Property

    Private x_shadowOpasity As Double
    Public Property ShadowOpasity As Double
        Get
            Return x_shadowOpasity
        End Get
        Set(value As Double)
            ' Gated, which is why the constructor opens LivePreview to set the 0.2 start value;
            ' ShadowFuzziness below works the same way.
            If LivePreview = True Then
                x_shadowOpasity = value
                NotifyPropertyChanged("ShadowOpasity")
            End If
        End Set
    End Property

    Private x_shadowFuzziness As Double
    Public Property ShadowFuzziness As Double
        Get
            Return x_shadowFuzziness
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_shadowFuzziness = value
                NotifyPropertyChanged("ShadowFuzziness")
            End If
        End Set
    End Property


    Private skew_Shadow As Double
    Public Overridable Property SkewShadow As Double
        Get
            Return skew_Shadow
        End Get
        Set(value As Double)
            If LivePreview = True Then
                ' Stores the raw value and derives TansformSkewShadow as its magnitude over 100,
                ' so the sign is lost: -30 and 30 both give 0.3. The derived write is gated too
                ' and passes because this branch already requires LivePreview.
                skew_Shadow = value
                Me.TansformSkewShadow = Math.Abs(value / 100)
                NotifyPropertyChanged("SkewShadow")
            End If
        End Set
    End Property


    Private tansform_SkewShadow As Double
    Public Property TansformSkewShadow As Double
        Get
            Return tansform_SkewShadow
        End Get
        Set(value As Double)
            If LivePreview = True Then
                tansform_SkewShadow = value
                NotifyPropertyChanged("TansformSkewShadow")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Written by XAngleModel from the model's X tilt; a value set here lasts only until the next X
    ''' angle.
    ''' </summary>
    Private tansform_ScaleShadow As Double
    Public Property TansformScaleShadow As Double
        Get
            Return tansform_ScaleShadow
        End Get
        Set(value As Double)
            If LivePreview = True Then
                tansform_ScaleShadow = value
                NotifyPropertyChanged("TansformScaleShadow")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Not gated. The reflection setters below switch it off and on to raise an off-then-on pair,
    ''' and BackgroundColor does the same.
    ''' </summary>
    Private f_ReflectionVisible As Boolean
    Public Property ReflectionVisible As Boolean
        Get
            Return f_ReflectionVisible
        End Get
        Set(value As Boolean)
            f_ReflectionVisible = value
            NotifyPropertyChanged("ReflectionVisible")
        End Set
    End Property

    Private f_ReflectionEnable As Boolean
    Public Property ReflectionEnable As Boolean
        Get
            Return f_ReflectionEnable
        End Get
        Set(value As Boolean)
            f_ReflectionEnable = value
            NotifyPropertyChanged("ReflectionEnable")
        End Set
    End Property

    Private f_ReflectionPosition As Point3D
    Public Overridable Property ReflectionPosition As Point3D
        Get
            Return f_ReflectionPosition
        End Get
        Set(value As Point3D)
            f_ReflectionPosition = value
            NotifyPropertyChanged("ReflectionPosition")
        End Set
    End Property

    Private f_ReflectionScale As Point3D
    Public Overridable Property ReflectionScale As Point3D
        Get
            Return f_ReflectionScale
        End Get
        Set(value As Point3D)
            f_ReflectionScale = value
            NotifyPropertyChanged("ReflectionScale")
        End Set
    End Property

    Private f_ReflectionRotate As Point3D
    Public Overridable Property ReflectionRotate As Point3D
        Get
            Return f_ReflectionRotate
        End Get
        Set(value As Point3D)
            f_ReflectionRotate = value
            NotifyPropertyChanged("ReflectionRotate")
        End Set
    End Property

    Private f_RfOpPosition As Point3D
    Public Overridable Property RfOpPosition As Point3D
        Get
            Return f_RfOpPosition
        End Get
        Set(value As Point3D)
            f_RfOpPosition = value
            NotifyPropertyChanged("RfOpPosition")
        End Set
    End Property

    Private f_RfOpScale As Point3D
    Public Overridable Property RfOpScale As Point3D
        Get
            Return f_RfOpScale
        End Get
        Set(value As Point3D)
            f_RfOpScale = value
            NotifyPropertyChanged("RfOpScale")
        End Set
    End Property


    Private f_ReflectionStrength As Double
    Public Overridable Property ReflectionStrength As Double
        Get
            Return f_ReflectionStrength
        End Get
        Set(value As Double)
            ' While the reflection is shown, it is turned off, the new value stored, and turned on
            ' again, so listeners see two ReflectionVisible changes and on the second already read
            ' the new value; the ReflectionStrength change itself comes last. When hidden, the
            ' value is only stored. Every reflection setter below repeats this pattern.
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionStrength = value
                    ReflectionVisible = True
                End If
                ' Also covers the hidden case, where the block above is skipped; when shown, this
                ' writes the same value a second time.
                f_ReflectionStrength = value
                NotifyPropertyChanged("ReflectionStrength")
            End If
        End Set
    End Property

    Private f_reflectionmaskendpoint As Point
    Public Overridable Property ReflectionMaskEndPoint As Point
        Get
            Return f_reflectionmaskendpoint
        End Get
        Set(value As Point)
            ' Also raises the X and Y names, because those getters read from this point rather
            ' than from their own fields.
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskendpoint = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskendpoint = value
                NotifyPropertyChanged("ReflectionMaskEndPoint")
                NotifyPropertyChanged("ReflectionMaskEndPointX")
                NotifyPropertyChanged("ReflectionMaskEndPointY")
            End If
        End Set
    End Property

    Private f_reflectionmaskendpointx As Double
    Public Overridable Property ReflectionMaskEndPointX As Double
        Get
            ' Read from ReflectionMaskEndPoint, so f_reflectionmaskendpointx only carries the new
            ' value into the setter and is never returned.
            Return ReflectionMaskEndPoint.X
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskendpointx = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskendpointx = value
                ' Going through the ReflectionMaskEndPoint setter keeps Y, toggles a shown
                ' reflection a second time, and raises ReflectionMaskEndPointX twice: once from
                ' there and once below.
                ReflectionMaskEndPoint = New Point(f_reflectionmaskendpointx, ReflectionMaskEndPoint.Y)
                NotifyPropertyChanged("ReflectionMaskEndPointX")
            End If
        End Set
    End Property

    Private f_reflectionmaskendpointy As Double
    Public Overridable Property ReflectionMaskEndPointY As Double
        Get
            Return ReflectionMaskEndPoint.Y
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskendpointy = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskendpointy = value
                ReflectionMaskEndPoint = New Point(ReflectionMaskEndPoint.X, f_reflectionmaskendpointy)
                NotifyPropertyChanged("ReflectionMaskEndPointY")
            End If
        End Set
    End Property

    Private f_reflectionmaskstartpoint As Point
    Public Overridable Property ReflectionMaskStartPoint As Point
        Get
            Return f_reflectionmaskstartpoint
        End Get
        Set(value As Point)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskstartpoint = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskstartpoint = value
                NotifyPropertyChanged("ReflectionMaskStartPoint")
                NotifyPropertyChanged("ReflectionMaskStartPointX")
                NotifyPropertyChanged("ReflectionMaskStartPointY")
            End If
        End Set
    End Property

    Private f_reflectionmaskstartpointx As Double
    Public Overridable Property ReflectionMaskStartPointX As Double
        Get
            ' As with the end point, the X and Y views read the start point, and writing one
            ' rebuilds the point while keeping the other coordinate.
            Return ReflectionMaskStartPoint.X
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskstartpointx = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskstartpointx = value
                ReflectionMaskStartPoint = New Point(f_reflectionmaskstartpointx, ReflectionMaskStartPoint.Y)
                NotifyPropertyChanged("ReflectionMaskStartPointX")
            End If
        End Set
    End Property

    Private f_reflectionmaskstartpointy As Double
    Public Overridable Property ReflectionMaskStartPointY As Double
        Get
            Return ReflectionMaskStartPoint.Y
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskstartpointy = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskstartpointy = value
                ReflectionMaskStartPoint = New Point(ReflectionMaskStartPoint.X, f_reflectionmaskstartpointy)
                NotifyPropertyChanged("ReflectionMaskStartPointY")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mask offsets and rotation are single values with no derived partners; only the visibility
    ''' toggle and their own change are raised.
    ''' </summary>
    Private f_reflectionmaskvisibleoffset As Double
    Public Overridable Property ReflectionMaskVisibleOffset As Double
        Get
            Return f_reflectionmaskvisibleoffset
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskvisibleoffset = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskvisibleoffset = value
                NotifyPropertyChanged("ReflectionMaskVisibleOffset")
            End If
        End Set
    End Property

    Private f_reflectionmaskinvisibleoffset As Double
    Public Overridable Property ReflectionMaskInvisibleOffset As Double
        Get
            Return f_reflectionmaskinvisibleoffset
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskinvisibleoffset = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskinvisibleoffset = value
                NotifyPropertyChanged("ReflectionMaskInvisibleOffset")
            End If
        End Set
    End Property

    Private f_reflectionmaskrotate As Double
    Public Overridable Property ReflectionMaskRotate As Double
        Get
            Return f_reflectionmaskrotate
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_reflectionmaskrotate = value
                    ReflectionVisible = True
                End If
                f_reflectionmaskrotate = value
                NotifyPropertyChanged("ReflectionMaskRotate")
            End If
        End Set
    End Property

    Private f_ReflectionAngleX As Double
    Public Overridable Property ReflectionAngleX As Double
        Get
            Return f_ReflectionAngleX
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionAngleX = value
                    ReflectionVisible = True
                End If
                f_ReflectionAngleX = value
                NotifyPropertyChanged("ReflectionAngleX")
            End If
        End Set
    End Property

    Private f_ReflectionAngleY As Double
    Public Overridable Property ReflectionAngleY As Double
        Get
            Return f_ReflectionAngleY
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionAngleY = value
                    ReflectionVisible = True
                End If
                f_ReflectionAngleY = value
                NotifyPropertyChanged("ReflectionAngleY")
            End If
        End Set
    End Property

    Private f_ReflectionPositionX As Double
    ''' <summary>
    ''' A plain Double, not linked to the Point3D ReflectionPosition; writing one leaves the other
    ''' unchanged, and the same holds for ReflectionPositionY.
    ''' </summary>
    Public Overridable Property ReflectionPositionX As Double
        Get
            Return f_ReflectionPositionX
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionPositionX = value
                    ReflectionVisible = True
                End If
                f_ReflectionPositionX = value
                NotifyPropertyChanged("ReflectionPositionX")
            End If
        End Set
    End Property

    Private f_ReflectionPositionY As Double
    Public Overridable Property ReflectionPositionY As Double
        Get
            Return f_ReflectionPositionY
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionPositionY = value
                    ReflectionVisible = True
                End If
                f_ReflectionPositionY = value
                NotifyPropertyChanged("ReflectionPositionY")
            End If
        End Set
    End Property

    Private f_ReflectionORotate As Double
    Public Overridable Property ReflectionORotate As Double
        Get
            Return f_ReflectionORotate
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionORotate = value
                    ReflectionVisible = True
                End If
                f_ReflectionORotate = value
                NotifyPropertyChanged("ReflectionORotate")
            End If
        End Set
    End Property

    Private f_ReflectionWidth As Double
    ''' <summary>
    ''' ReflectionWidth and ReflectionHeight are stored separately and not tied to ReflectionScale.
    ''' </summary>
    Public Overridable Property ReflectionWidth As Double
        Get
            Return f_ReflectionWidth
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionWidth = value
                    ReflectionVisible = True
                End If
                f_ReflectionWidth = value
                NotifyPropertyChanged("ReflectionWidth")
            End If
        End Set
    End Property

    Private f_ReflectionHeight As Double
    Public Overridable Property ReflectionHeight As Double
        Get
            Return f_ReflectionHeight
        End Get
        Set(value As Double)
            If LivePreview Then
                If ReflectionVisible Then
                    ReflectionVisible = False
                    f_ReflectionHeight = value
                    ReflectionVisible = True
                End If
                f_ReflectionHeight = value
                NotifyPropertyChanged("ReflectionHeight")
            End If
        End Set
    End Property

    Private ReflectionUnvisible As Boolean
    Private x_angle_model As Double
    Public Overridable Property XAngleModel As Double
        Get
            Return x_angle_model
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_angle_model = value
                ' Only tilts from just below 0 down to -90 scale the shadow, rising linearly: -40
                ' gives 0.5, -80 gives 1 and -90 gives 1.125. Zero, positive values and values
                ' below -90 all give 0.
                If value < 0 AndAlso value >= -90 Then
                    TansformScaleShadow = ((-value) / 80)
                Else
                    TansformScaleShadow = 0
                End If
                NotifyPropertyChanged("XAngleModel")
            End If
        End Set
    End Property

    Private y_angle_model As Double
    Public Overridable Property YAngleModel As Double
        Get
            Return y_angle_model
        End Get
        Set(value As Double)
            If LivePreview = True Then
                ' Below 40, YOffset follows the 0→0.2 line over 0..40, while XOffset is 0. From 40
                ' to 90, at 65: YOffset = 0.1, XOffset = 0.05. From 90, YOffset is 0 and XOffset
                ' runs 0.1 at 90, 0 at 107.5 and -0.1 at 125. In the outer two bands XOffset is
                ' mirrored for negative angles.
                y_angle_model = value
                ' The bands meet at 40 and 90. At 40 the middle band gives YOffset 0.2 and XOffset
                ' 0, the first band's end values; at 90 the outer band gives XOffset 0.1 and
                ' YOffset 0, the middle band's end values; so both offsets change smoothly across
                ' each edge.
                If Math.Abs(value) < 40 Then
                    ' XOffset and YOffset go through their gated setters, each raising its own
                    ' change; they pass because this branch already requires LivePreview.
                    YOffset = CalcValue(0, 40, 0, 0.2, Math.Abs(value))
                    XOffset = 0
                End If

                If Math.Abs(value) < 90 AndAlso Math.Abs(value) >= 40 Then
                    YOffset = CalcValue(40, 90, 0.2, 0, Math.Abs(value))
                    XOffset = CalcValue(40, 90, 0, 0.1, Math.Abs(value))
                    If value < 0 Then
                        XOffset = XOffset * -1
                    End If
                End If

                If Math.Abs(value) >= 90 Then
                    YOffset = 0
                    ' CalcValue does not clamp, so past 125 XOffset keeps falling: 160 gives 0.1 -
                    ' 0.2 * 70 / 35 = -0.3, and -160 gives 0.3 after the sign flip.
                    XOffset = CalcValue(90, 125, 0.1, -0.1, Math.Abs(value))
                    If value < 0 Then
                        XOffset = XOffset * -1
                    End If
                End If

                NotifyPropertyChanged("YAngleModel")
            End If
        End Set
    End Property

    Private z_angle_model As Double
    Public Overridable Property ZAngleModel As Double
        Get
            Return z_angle_model
        End Get
        Set(value As Double)
            If LivePreview = True Then
                z_angle_model = value
                ' SkewShadow is set first and then replaced by 0 for magnitudes strictly between
                ' 75 and 95. So 80 raises SkewShadow twice and leaves TansformSkewShadow at 0,
                ' while 75 and 95 keep skews of 0.75 and 0.95.
                SkewShadow = value
                If Math.Abs(value) > 75 AndAlso Math.Abs(value) < 95 Then
                    SkewShadow = 0
                End If
                NotifyPropertyChanged("ZAngleModel")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each model reset goes through its angle setter, so it also resets the derived state: X sets
    ''' the shadow scale to 0, Y sets both offsets to 0, and Z sets the skew to 0. Like the setters,
    ''' the resets do nothing while LivePreview is off.
    ''' </summary>
    Public Overridable Sub ToStartXModelRotationg()
        XAngleModel = 0
    End Sub

    Public Overridable Sub ToStartYModelRotationg()
        YAngleModel = 0
    End Sub

    Public Overridable Sub ToStartZModelRotationg()
        ZAngleModel = 0
    End Sub

    Public Overridable Sub ToStartXCameraRotationg()
        XAngleCamera = 0
    End Sub

    Public Overridable Sub ToStartYCameraRotationg()
        YAngleCamera = 0
    End Sub

    Public Overridable Sub ToStartZCameraRotationg()
        ZAngleCamera = 0
    End Sub

    Private x_angle_camera As Double
    ''' <summary>
    ''' The camera angles are plain gated values with no derived state; the ToStart camera rotation
    ''' methods above set them back to 0.
    ''' </summary>
    Public Overridable Property XAngleCamera As Double
        Get
            Return x_angle_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_angle_camera = value
                NotifyPropertyChanged("XAngleCamera")
            End If
        End Set
    End Property


    Private y_angle_camera As Double
    Public Overridable Property YAngleCamera As Double
        Get
            Return y_angle_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_angle_camera = value
                NotifyPropertyChanged("YAngleCamera")
            End If
        End Set
    End Property

    Private z_angle_camera As Double
    Public Overridable Property ZAngleCamera As Double
        Get
            Return z_angle_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                z_angle_camera = value
                NotifyPropertyChanged("ZAngleCamera")
            End If
        End Set
    End Property

    Public Overridable Sub ToStartXCameraLight()
        ' Builds the vector from the current Y and Z getters, so only X resets. Center is set
        ' straight to 500 whatever Z holds.
        CameraLight = New Vector3D(0, YLightCamera, ZLightCamera)
        Center = 500
    End Sub

    Public Overridable Sub ToStartYCameraLight()
        ' The Y light component resets to 1, not 0, while X and Z keep their values.
        CameraLight = New Vector3D(XLightCamera, 1, ZLightCamera)
        Center = 500
    End Sub

    Public Overridable Sub ToStartZCameraLight()
        ' Z = 0 through ZLightCamera would give Center 500 as well, but CameraLight writes the
        ' field directly, so Center is set here.
        CameraLight = New Vector3D(XLightCamera, YLightCamera, 0)
        Center = 500
    End Sub

    Private camera_light As Vector3D
    Public Overridable Property CameraLight As Vector3D
        Get
            ' Read from the components, which the X/Y/ZLightCamera setters write.
            Return New Vector3D(x_light_camera, y_light_camera, z_light_camera)
        End Get
        Set(value As Vector3D)
            If LivePreview Then
                ' camera_light is stored, but the getter rebuilds the vector from the component
                ' fields. So the per-axis setters change what CameraLight returns without raising
                ' CameraLight.
                camera_light = value
                x_light_camera = camera_light.X
                y_light_camera = camera_light.Y
                ' Components are written as fields, so ZLightCamera's setter does not run and
                ' Center is not recomputed by this setter.
                z_light_camera = camera_light.Z
                NotifyPropertyChanged("CameraLight")
                NotifyPropertyChanged("XLightCamera")
                NotifyPropertyChanged("YLightCamera")
                NotifyPropertyChanged("ZLightCamera")
            End If
        End Set
    End Property

    ''' <summary>
    ''' A gated value with no derived partners, separate from the light components.
    ''' </summary>
    Private y_shadow_camera As Double
    Public Property YShadowCamera As Double
        Get
            Return y_shadow_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_shadow_camera = value
                NotifyPropertyChanged("YShadowCamera")
            End If
        End Set
    End Property

    Private x_light_camera As Double
    Public Property XLightCamera As Double
        Get
            Return x_light_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                x_light_camera = value
                NotifyPropertyChanged("XLightCamera")
            End If
        End Set
    End Property

    Private y_light_camera As Double
    Public Overridable Property YLightCamera As Double
        Get
            Return y_light_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                y_light_camera = value
                NotifyPropertyChanged("YLightCamera")
            End If
        End Set
    End Property


    Private z_light_camera As Double
    Public Property ZLightCamera As Double
        Get
            Return z_light_camera
        End Get
        Set(value As Double)
            If LivePreview = True Then
                z_light_camera = value
                ' Center falls linearly as Z rises: Z = 0 gives 500, Z = 1 gives 350 and Z = 2
                ' gives 200.
                Center = 350 + (1 - value) * 150
                NotifyPropertyChanged("ZLightCamera")
            End If
        End Set
    End Property


    ''' <summary>
    ''' Not gated; written by ZLightCamera and by the ToStart light methods, and settable directly.
    ''' </summary>
    Private f_center As Double
    Public Property Center As Double
        Get
            Return f_center
        End Get
        Set(value As Double)
            f_center = value
            NotifyPropertyChanged("Center")
        End Set
    End Property


    ''' <summary>
    ''' Starts as an empty list, so LivePreview's loop has a list to run over before ActionList is
    ''' ever set.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction)
    Public Overridable Property ActionList As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(value As List(Of ModelAction))
            ' The new list's actions keep whatever LivePreview flag they had until LivePreview is
            ' next set.
            f_actionList = value
            NotifyPropertyChanged("ActionList")
        End Set
    End Property

    Private f_backgroundColor As Color
    Public Property BackgroundColor As Color
        Get
            Return f_backgroundColor
        End Get
        Set(value As Color)
            f_backgroundColor = value
            NotifyPropertyChanged("BackgroundColor")
            ' BackgroundColorBrush is derived from this colour, so its name is raised here. A
            ' shown reflection is then toggled off and on, the same pair the reflection setters
            ' raise.
            NotifyPropertyChanged("BackgroundColorBrush")
            If ReflectionVisible Then
                ReflectionVisible = False
                ReflectionVisible = True
            End If
        End Set
    End Property

    Public ReadOnly Property BackgroundColorBrush As SolidColorBrush
        Get
            ' Returns a new brush on each read.
            Return New SolidColorBrush(BackgroundColor)
        End Get
    End Property

    Private f_isHard As Boolean
    ''' <summary>
    ''' Raises no change; CopyFaces carries it between variants along with the faces.
    ''' </summary>
    Public Property IsHard As Boolean
        Get
            Return f_isHard
        End Get
        Set(value As Boolean)
            f_isHard = value
        End Set
    End Property

    ''' <summary>
    ''' Each action in ActionList receives the same flag. A list replaced by Nothing throws when the
    ''' loop starts. The change is raised once, after the loop.
    ''' </summary>
    Private f_livePreview As Boolean
    Public Property LivePreview As Boolean
        Get
            Return f_livePreview
        End Get
        Set(value As Boolean)
            ' The field is written before the loop, so by the time the actions and listeners are
            ' updated the new flag can already be read here.
            f_livePreview = value
            Dim m As ModelAction
            For Each m In ActionList
                m.LivePreview = value
            Next
            NotifyPropertyChanged("LivePreview")
        End Set
    End Property

    Private f_allowCombine As Boolean
    Public Property AllowCombine As Boolean
        Get
            Return f_allowCombine
        End Get
        Set(value As Boolean)
            f_allowCombine = value
            NotifyPropertyChanged("AllowCombine")
        End Set
    End Property

    Private f_BooksCount As Integer
    Public Overridable Property BooksCount As Integer
        Get
            Return f_BooksCount
        End Get
        Set(value As Integer)
            f_BooksCount = value
            NotifyPropertyChanged("BooksCount")
        End Set
    End Property

    ''' <summary>
    ''' Takes over the faces, edge colours and cover kind that the preview gave another variant
    ''' of the same model, when the preview switches between its flat and bent forms.
    ''' </summary>
    Protected Sub CopyFaces(ByVal source As Model3dViewModel)
        Front = source.Front
        ' Front and FrontImage travel together, so Front1 to Front4, which derive from FrontImage,
        ' match the copied front.
        FrontImage = source.FrontImage
        Spine = source.Spine
        Top = source.Top
        Back = source.Back
        ' The colour setters raise even when the copied colour equals the current one.
        TopColor = source.TopColor
        BottomColor = source.BottomColor
        SpineColor = source.SpineColor
        SpineSecondColor = source.SpineSecondColor
        IsHard = source.IsHard
    End Sub

    ''' <summary>
    ''' Opens the gate first, because nearly every value below goes through a LivePreview-gated
    ''' setter. Order matters: YAngleModel and ZAngleModel derive offsets and shadow skew, and the
    ''' XOffset and YOffset lines after them overwrite the derived offsets with the stored ones.
    ''' LockScale is not taken from settings, so with it on each scaling line spreads to all three
    ''' axes and the last one applied wins, within ZScaling's limit of 2.
    ''' </summary>
    Public Overridable Sub AddModelProperty(settings As ModelSettingsProperty)
        If LivePreview = False Then
            LivePreview = True
        End If
        XScaling = settings.XScaling
        YScaling = settings.YScaling
        ZScaling = settings.ZScaling

        XAngleModel = settings.XAngleModel
        YAngleModel = settings.YAngleModel
        ZAngleModel = settings.ZAngleModel

        XAngleCamera = settings.XAngleCamera
        YAngleCamera = settings.YAngleCamera
        ZAngleCamera = settings.ZAngleCamera

        ' CameraLight writes the light fields directly, so Center keeps its previous value rather
        ' than following the stored Z.
        CameraLight = settings.CameraLight

        XOffset = settings.XOffset
        YOffset = settings.YOffset
        ZOffset = settings.ZOffset

        ' The reflection values arrive while ReflectionVisible still holds its old state, and each
        ' toggles the reflection if it is shown; ReflectionVisible itself is applied further down.
        ReflectionStrength = settings.ReflectionStrength

        ReflectionAngleX = settings.ReflectionAngleX
        ReflectionAngleY = settings.ReflectionAngleY

        ReflectionPositionX = settings.ReflectionPositionX
        ReflectionPositionY = settings.ReflectionPositionY

        ReflectionORotate = settings.ReflectionORotate

        ReflectionWidth = settings.ReflectionWidth
        ReflectionHeight = settings.ReflectionHeight
        ReflectionEnable = settings.ReflectionEnable

        ReflectionMaskEndPoint = settings.ReflectionMaskEndPoint
        ReflectionMaskStartPoint = settings.ReflectionMaskStartPoint
        ReflectionMaskInvisibleOffset = settings.ReflectionMaskInvisibleOffset
        ReflectionMaskVisibleOffset = settings.ReflectionMaskVisibleOffset
        ReflectionMaskRotate = settings.ReflectionMaskRotate

        ShadowVisible = settings.ShadowVisible
        AllowCombine = settings.AllowCombine

        ReflectionVisible = settings.ReflectionVisible
        ' Takes the same List instance as settings, not a copy, so actions added through either
        ' reference are seen by both.
        ActionList = settings.ActionList
        BooksCount = settings.BooksCount
        ' LivePreview comes after ActionList and BooksCount, so it reaches the actions they leave.
        LivePreview = settings.LivePreview
        ' BackgroundColor is not gated, so it is applied even when settings has just turned
        ' LivePreview off.
        BackgroundColor = settings.BackgroundColor
    End Sub

    ''' <summary>
    ''' GetHbitmap gives the caller a GDI bitmap handle that disposing the Bitmap does not release;
    ''' this import lets ImageToMaterial release it.
    ''' </summary>
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' path is a manifest resource name looked up in the entry assembly, not in the assembly that
    ''' holds this class. The result is a DiffuseMaterial with an ImageBrush, the same form as
    ''' Front1 to Front4.
    ''' </summary>
    Public Function ImageToMaterial(path As String) As Material

        Dim asm As System.Reflection.Assembly
        asm = System.Reflection.Assembly.GetEntryAssembly

        Dim imsc As BitmapSource
        Using stream = asm.GetManifestResourceStream(path), bmp As New System.Drawing.Bitmap(stream)
            ' This converts the GDI+ bitmap into a WPF BitmapSource so it can be used as an
            ' ImageBrush source. The copy holds its own pixels, so the GDI handle is freed at once.
            Dim hBitmap As IntPtr = bmp.GetHbitmap()
            imsc = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(hBitmap, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
            DeleteObject(hBitmap)
        End Using

        Dim m As New DiffuseMaterial()
        Dim ib As New ImageBrush()
        ib.ImageSource = imsc
        m.Brush = ib

        Return m
    End Function

    Private f_previewImage As ImageSource
    ''' <summary>
    ''' Neither PreviewImage nor ReflectionImage raises a change, so a binding sees a new image only
    ''' when it reads the property again.
    ''' </summary>
    Public Property PreviewImage As ImageSource
        Get
            Return f_previewImage
        End Get
        Set(value As ImageSource)
            f_previewImage = value
        End Set
    End Property

    Private f_reflectionImage As ImageSource
    Public Property ReflectionImage As ImageSource
        Get
            Return f_reflectionImage
        End Get
        Set(value As ImageSource)
            f_reflectionImage = value
        End Set
    End Property

    ''' <summary>
    ''' Linear interpolation through (x1, y1) and (x2, y2), evaluated at val, with no clamping
    ''' outside the range: CalcValue(0, 40, 0, 0.2, 20) gives 0.1, and CalcValue(40, 90, 0.2, 0, 65)
    ''' gives 0.1. With x1 equal to x2 the Double division gives an infinity or NaN rather than an
    ''' exception.
    ''' </summary>
    Public Function CalcValue(x1 As Double, x2 As Double, y1 As Double, y2 As Double, val As Double) As Double
        Return ((y2 - y1) * (val - x1)) / (x2 - x1) + y1
    End Function

    Private f_Location As Point


    ''' <summary>
    ''' Location and Size are plain values that raise no change when written.
    ''' </summary>
    Public Property Location() As Point
        Get
            Return f_Location
        End Get
        Set(ByVal value As Point)
            f_Location = value
        End Set
    End Property

    Private f_Size As Point


    Public Property Size() As Point
        Get
            Return f_Size
        End Get
        Set(ByVal value As Point)
            f_Size = value
        End Set
    End Property

End Class

End Namespace
