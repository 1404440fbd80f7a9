' Takes a snapshot of a Model3dViewModel's view settings: scaling, offsets, model and camera
' angles, lighting, reflection and mask parameters, flags and layout. The constructor taking a
' model reads each value from it. Only YAngleCamera and ZAngleCamera raise change notifications,
' and the other setters just store the value. The two image fields are public fields marked
' XmlIgnore, so XmlSerializer skips them.
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels
Imports System.Windows.Media
Imports System.Windows
Imports System.Xml.Serialization

Namespace ViewModels.PreviewModel
    Public Class ModelSettingsProperty
        Inherits BaseViewModel


#Region " Properties "

        ''' <summary>
        ''' Defaults to True, and the model constructor overwrites it with model.IsHard.
        ''' </summary>
        Private f_isHard As Boolean = True
        Property IsHard() As Boolean
            Get
                Return f_isHard
            End Get
            Set(ByVal value As Boolean)
                f_isHard = value
            End Set
        End Property

#Region " *Angel Properties* "
        ''' <summary>
        ''' The three scaling factors default to 1, the identity factor, while the offsets and
        ''' angles below default to 0.
        ''' </summary>
        Private x_scaling As Double = 1
        Property XScaling() As Double
            Get
                Return x_scaling
            End Get
            Set(ByVal value As Double)
                x_scaling = value
            End Set
        End Property

        Private y_scaling As Double = 1
        Property YScaling() As Double
            Get
                Return y_scaling
            End Get
            Set(ByVal value As Double)
                y_scaling = value
            End Set
        End Property

        Private z_scaling As Double = 1
        Property ZScaling() As Double
            Get
                Return z_scaling
            End Get
            Set(ByVal value As Double)
                z_scaling = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' The model constructor does not copy this value, so it stays at the default Point3D (0,
        ''' 0, 0) unless it is set directly.
        ''' </summary>
        Private camera_position As Point3D
        Property CameraPosition() As Point3D
            Get
                Return camera_position
            End Get
            Set(ByVal value As Point3D)
                camera_position = value
            End Set
        End Property


        Private x_angle_model As Double = 0
        Property XAngleModel() As Double
            Get
                Return x_angle_model
            End Get
            Set(ByVal value As Double)
                x_angle_model = value
            End Set
        End Property

        Private y_angle_model As Double = 0
        Property YAngleModel() As Double
            Get
                Return y_angle_model
            End Get
            Set(ByVal value As Double)
                y_angle_model = value
            End Set
        End Property

        Private z_angle_model As Double = 0
        Property ZAngleModel() As Double
            Get
                Return z_angle_model
            End Get
            Set(ByVal value As Double)
                z_angle_model = value
            End Set
        End Property

        Private x_angle_camera As Double = 0
        Property XAngleCamera() As Double
            Get
                Return x_angle_camera
            End Get
            Set(ByVal value As Double)
                x_angle_camera = value
            End Set
        End Property

        ''' <summary>
        ''' Of the camera angles, Y and Z notify through the inherited NotifyPropertyChanged, but X
        ''' does not.
        ''' </summary>
        Private y_angle_camera As Double = 0
        Property YAngleCamera() As Double
            Get
                Return y_angle_camera
            End Get
            Set(ByVal value As Double)
                y_angle_camera = value
                NotifyPropertyChanged("YAngleCamera")
            End Set
        End Property

        Private z_angle_camera As Double = 0
        Property ZAngleCamera() As Double
            Get
                Return z_angle_camera
            End Get
            Set(ByVal value As Double)
                z_angle_camera = value
                NotifyPropertyChanged("ZAngleCamera")
            End Set
        End Property

        Private x_offset As Double = 0
        Property XOffset() As Double
            Get
                Return x_offset
            End Get
            Set(ByVal value As Double)
                x_offset = value
            End Set
        End Property

        Private y_offset As Double = 0
        Property YOffset() As Double
            Get
                Return y_offset
            End Get
            Set(ByVal value As Double)
                y_offset = value
            End Set
        End Property

        Private z_offset As Double = 0
        Property ZOffset() As Double
            Get
                Return z_offset
            End Get
            Set(ByVal value As Double)
                z_offset = value
            End Set
        End Property

        ''' <summary>
        ''' Vector3D is a structure, so the value copied from the model is independent of the
        ''' model's own field.
        ''' </summary>
        Private camera_light As Vector3D
        Property CameraLight() As Vector3D
            Get
                Return camera_light
            End Get
            Set(ByVal value As Vector3D)
                camera_light = value
            End Set
        End Property

        ''' <summary>
        ''' ReflectionVisible and ReflectionEnable are separate flags. Both default to False and are
        ''' copied from the model independently.
        ''' </summary>
        Private f_ReflectionVisible As Boolean
        Property ReflectionVisible() As Boolean
            Get
                Return f_ReflectionVisible
            End Get
            Set(ByVal value As Boolean)
                f_ReflectionVisible = value
            End Set
        End Property

        Private f_ReflectionEnable As Boolean
        Public Property ReflectionEnable() As Boolean
            Get
                Return f_ReflectionEnable
            End Get
            Set(ByVal value As Boolean)
                f_ReflectionEnable = value
            End Set
        End Property

        Private f_ShadowVisible As Boolean
        Property ShadowVisible() As Boolean
            Get
                Return f_ShadowVisible
            End Get
            Set(ByVal value As Boolean)
                f_ShadowVisible = value
            End Set
        End Property

        ''' <summary>
        ''' The reflection members from here on are Overridable. The model constructor assigns
        ''' through them, so a subclass override would run during construction.
        ''' </summary>
        Private f_ReflectionStrength As Double
        Public Overridable Property ReflectionStrength() As Double
            Get
                Return f_ReflectionStrength
            End Get
            Set(ByVal value As Double)
                f_ReflectionStrength = value
            End Set
        End Property

        ''' <summary>
        ''' The mask start and end points are Point structures that default to (0, 0) and are copied
        ''' by value.
        ''' </summary>
        Private f_reflectionmaskendpoint As Point
        Public Overridable Property ReflectionMaskEndPoint() As Point
            Get
                Return f_reflectionmaskendpoint
            End Get
            Set(ByVal value As Point)
                f_reflectionmaskendpoint = value
            End Set
        End Property

        Private f_reflectionmaskstartpoint As Point
        Public Overridable Property ReflectionMaskStartPoint() As Point
            Get
                Return f_reflectionmaskstartpoint
            End Get
            Set(ByVal value As Point)
                f_reflectionmaskstartpoint = value
            End Set
        End Property

        Private f_reflectionmaskvisibleoffset As Double
        Public Overridable Property ReflectionMaskVisibleOffset() As Double
            Get
                Return f_reflectionmaskvisibleoffset
            End Get
            Set(ByVal value As Double)
                f_reflectionmaskvisibleoffset = value
            End Set
        End Property

        Private f_reflectionmaskinvisibleoffset As Double
        Public Overridable Property ReflectionMaskInvisibleOffset() As Double
            Get
                Return f_reflectionmaskinvisibleoffset
            End Get
            Set(ByVal value As Double)
                f_reflectionmaskinvisibleoffset = value
            End Set
        End Property

        Private f_reflectionmaskrotate As Double
        Public Overridable Property ReflectionMaskRotate() As Double
            Get
                Return f_reflectionmaskrotate
            End Get
            Set(ByVal value As Double)
                f_reflectionmaskrotate = value
            End Set
        End Property

        Private f_ReflectionAngleX As Double
        Public Overridable Property ReflectionAngleX() As Double
            Get
                Return f_ReflectionAngleX
            End Get
            Set(value As Double)
                f_ReflectionAngleX = value
            End Set
        End Property

        Private f_ReflectionAngleY As Double
        Public Overridable Property ReflectionAngleY() As Double
            Get
                Return f_ReflectionAngleY
            End Get
            Set(value As Double)
                f_ReflectionAngleY = value
            End Set
        End Property

        Private f_ReflectionPositionX As Double
        Public Overridable Property ReflectionPositionX() As Double
            Get
                Return f_ReflectionPositionX
            End Get
            Set(value As Double)
                f_ReflectionPositionX = value
            End Set
        End Property

        Private f_ReflectionPositionY As Double
        Public Overridable Property ReflectionPositionY() As Double
            Get
                Return f_ReflectionPositionY
            End Get
            Set(value As Double)
                f_ReflectionPositionY = value
            End Set
        End Property

        Private f_ReflectionORotate As Double
        Public Overridable Property ReflectionORotate() As Double
            Get
                Return f_ReflectionORotate
            End Get
            Set(value As Double)
                f_ReflectionORotate = value
            End Set
        End Property

        Private f_ReflectionWidth As Double
        Public Overridable Property ReflectionWidth() As Double
            Get
                Return f_ReflectionWidth
            End Get
            Set(value As Double)
                f_ReflectionWidth = value
            End Set
        End Property

        Private f_ReflectionHeight As Double
        Public Overridable Property ReflectionHeight() As Double
            Get
                Return f_ReflectionHeight
            End Get
            Set(value As Double)
                f_ReflectionHeight = value
            End Set
        End Property

        Private f_allowCombine As Boolean = False
        Property AllowCombine As Boolean
            Get
                Return f_allowCombine
            End Get
            Set(value As Boolean)
                f_allowCombine = value
            End Set
        End Property

        ''' <summary>
        ''' Only stored here, and nothing in this class reads it, unlike ModelAction, where
        ''' LivePreview gates value changes.
        ''' </summary>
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

        Private f_BooksCount As Integer = 0
        Property BooksCount As Integer
            Get
                Return f_BooksCount
            End Get
            Set(value As Integer)
                f_BooksCount = value
            End Set
        End Property

        ''' <summary>
        ''' Starts as an empty list, so an instance made with the parameterless constructor has no
        ''' actions rather than Nothing.
        ''' </summary>
        Private f_actionList As New List(Of ModelAction)
        Public Property ActionList() As List(Of ModelAction)
            Get
                Return f_actionList
            End Get
            Set(value As List(Of ModelAction))
                f_actionList = value
            End Set
        End Property


        ''' <summary>
        ''' Location and Size are Point structures, copied from the model by value.
        ''' </summary>
        Private f_Location As Point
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

        ''' <summary>
        ''' Defaults to white until the model constructor overwrites it.
        ''' </summary>
        Private f_backgroundColor As Color = Colors.White
        Public Property BackgroundColor() As Color
            Get
                Return f_backgroundColor
            End Get
            Set(ByVal value As Color)
                f_backgroundColor = value
            End Set
        End Property

        ''' <summary>
        ''' Public fields rather than properties, marked XmlIgnore so XmlSerializer leaves them out.
        ''' The model constructor stores the model's ImageSource references without copying the
        ''' images.
        ''' </summary>
        <XmlIgnore()>
        Public PreviewImage As ImageSource
        <XmlIgnore()>
        Public ReflectionImage As ImageSource
#End Region

        ''' <summary>
        ''' Leaves every default in place. XmlSerializer needs a public parameterless constructor to
        ''' create instances.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Copies each value through its property setter, so only YAngleCamera and ZAngleCamera
        ''' notify during construction, and CameraPosition is left at its default. A Nothing model
        ''' throws NullReferenceException on the first read.
        ''' </summary>
        Public Sub New(model As Model3dViewModel)
            XScaling = model.XScaling
            YScaling = model.YScaling
            ZScaling = model.ZScaling

            XOffset = model.XOffset
            YOffset = model.YOffset
            ZOffset = model.ZOffset

            XAngleModel = model.XAngleModel
            YAngleModel = model.YAngleModel
            ZAngleModel = model.ZAngleModel

            XAngleCamera = model.XAngleCamera
            YAngleCamera = model.YAngleCamera
            ZAngleCamera = model.ZAngleCamera

            CameraLight = model.CameraLight


            ' Reference types, so the snapshot shares these images with the model.
            PreviewImage = model.PreviewImage
            ReflectionImage = model.ReflectionImage

            ReflectionVisible = model.ReflectionVisible
            ReflectionStrength = model.ReflectionStrength

            ReflectionAngleX = model.ReflectionAngleX
            ReflectionAngleY = model.ReflectionAngleY

            ReflectionPositionX = model.ReflectionPositionX
            ReflectionPositionY = model.ReflectionPositionY

            ReflectionORotate = model.ReflectionORotate
            ReflectionWidth = model.ReflectionWidth
            ReflectionHeight = model.ReflectionHeight

            ReflectionEnable = model.ReflectionEnable


            ReflectionMaskStartPoint = model.ReflectionMaskStartPoint
            ReflectionMaskEndPoint = model.ReflectionMaskEndPoint
            ReflectionMaskVisibleOffset = model.ReflectionMaskVisibleOffset
            ReflectionMaskInvisibleOffset = model.ReflectionMaskInvisibleOffset
            ReflectionMaskRotate = model.ReflectionMaskRotate

            ShadowVisible = model.ShadowVisible

            AllowCombine = model.AllowCombine
            LivePreview = model.LivePreview
            IsHard = model.IsHard
            ' Stores the list reference that model.ActionList returns. For the paper models shown,
            ' that is their own list, so the snapshot shares the list and its ModelAction objects
            ' instead of copying them.
            ActionList = model.ActionList
            BooksCount = model.BooksCount
            Location = model.Location
            Size = model.Size
            BackgroundColor = model.BackgroundColor

        End Sub

    End Class
End Namespace
