' Holds the view state of a box-shaped 3D model. Shadow, reflection and camera values each live in
' a backing field, and each setter raises a change notification with the property's name. The
' camera position is kept twice, as a Point3D and as three separate coordinates, and the setters
' of each form update the other. All camera setters do nothing unless LivePreview is true. The
' ToStart methods copy values from the public Camera_Start and
' StartXCameraRotating/StartYCameraRotating fields back through the camera properties, so those
' fields should be filled before a reset is requested.
Imports System.Windows.Media.Media3D

Namespace ViewModels
Public Class BoxViewModel
    Inherits Model3dViewModel

    Public Sub New()
    End Sub

    Public Sub New(ByVal isHard As Boolean)
        ' Only stores the flag in the inherited IsHard property; every other value keeps its
        ' default until it is set.
        Me.IsHard = isHard
    End Sub

    Private f_ShadowTransform As Double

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
    ''' <summary>
    ''' Shadows hides the inherited Camera_Start member, so code in this class reads this field
    ''' instead, which is the origin (0,0,0) until something assigns it.
    ''' </summary>
    Public Shadows Camera_Start As Point3D

    Public Overrides Sub ToStartXCameraPosition()
        ' Goes through the XCameraPositon setter, so the reset is ignored while LivePreview is
        ' false and otherwise also refreshes CameraPosition.
        XCameraPositon = Camera_Start.X
    End Sub

    Public Overrides Sub ToStartYCameraPosition()
        YCameraPositon = Camera_Start.Y
    End Sub

    Public Overrides Sub ToStartZCameraPosition()
        ZCameraPositon = Camera_Start.Z
    End Sub

    Private camera_position As Point3D

    Public Overrides Property CameraPosition As Point3D
        Get
            Return camera_position
        End Get
        Set(ByVal value As Point3D)
            ' Writes are dropped silently when LivePreview is false. Otherwise the three
            ' coordinate fields are written directly rather than through their properties, so
            ' their setters do not call back here. Only CameraPosition is announced, not the
            ' single coordinates.
            If LivePreview = True Then
                camera_position = value
                x_cameraPositon = camera_position.X
                y_cameraPositon = camera_position.Y
                z_cameraPositon = camera_position.Z
                NotifyPropertyChanged("CameraPosition")
            End If
        End Set
    End Property

    Private x_cameraPositon As Double
    Public Overrides Property XCameraPositon As Double
        Get
            Return x_cameraPositon
        End Get
        Set(ByVal value As Double)
            If LivePreview = True Then
                x_cameraPositon = value
                ' Rebuilds the point from the new X and the current Y and Z, and the
                ' CameraPosition setter then writes x_cameraPositon again with the same value.
                ' Example: with the camera at (1,2,3), setting X to 5 gives (5,2,3).
                CameraPosition = New Point3D(x_cameraPositon, camera_position.Y, camera_position.Z)
                NotifyPropertyChanged("XCameraPositon")
            End If
        End Set
    End Property

    Private y_cameraPositon As Double
    Public Overrides Property YCameraPositon As Double
        Get
            Return y_cameraPositon
        End Get
        Set(ByVal value As Double)
            If LivePreview = True Then
                y_cameraPositon = value
                CameraPosition = New Point3D(camera_position.X, y_cameraPositon, camera_position.Z)
                NotifyPropertyChanged("YCameraPositon")
            End If
        End Set
    End Property
    Private z_cameraPositon As Double
    Public Overrides Property ZCameraPositon As Double

        Get
            Return z_cameraPositon
        End Get
        Set(ByVal value As Double)
            If LivePreview = True Then
                z_cameraPositon = value
                CameraPosition = New Point3D(camera_position.X, camera_position.Y, z_cameraPositon)
                NotifyPropertyChanged("ZCameraPositon")
            End If
        End Set
   
    End Property
    Public StartXCameraRotating As Double
    Public StartYCameraRotating As Double

    Public Overrides Sub ToStartXCameraRotationg()
        ' StartXCameraRotating is 0 unless assigned, so a reset before assignment turns the camera
        ' back to 0.
        XAngleCamera = StartXCameraRotating
    End Sub

    Public Overrides Sub ToStartYCameraRotationg()
        YAngleCamera = StartYCameraRotating
    End Sub
     
    Private f_firstAction As ModelAction

    Public Property FirstAction As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property

    Private f_actionList As New List(Of ModelAction)

    Public Overrides Property ActionList As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            f_actionList = value
            ' FirstAction follows the first element of a non-empty list, and an empty list leaves
            ' the previous FirstAction in place. The value must not be Nothing, because Count is
            ' read without a check.
            If f_actionList.Count > 0 Then FirstAction = f_actionList.Item(0)
            NotifyPropertyChanged("ActionList")
        End Set
    End Property
End Class
End Namespace
