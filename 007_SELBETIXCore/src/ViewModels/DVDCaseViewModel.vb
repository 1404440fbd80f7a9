' Holds the 3D view state for a DVD case model: left and right face materials, a fixed camera
' start, and one open/close action kept both alone and as the only entry of ActionList. It also
' holds reflection and shadow values, and X/Y/Z offsets stored at ten times the value written.
' YAngleModel ties these together. While LivePreview is true, each new angle falls into one of
' three bands and writes YOffset and XOffset from it, and those setters apply the tenfold scale.
' Each stored setter reports its change by name through NotifyPropertyChanged.
Imports System.Windows.Media.Media3D

Namespace ViewModels
    Public Class DVDCaseViewModel
        Inherits Model3dViewModel
        Public ReadOnly Property CDLeftFase As Material
            Get
                Return Me.ImageToMaterial("SELBETIX.View.CDLeftFase.png")
            End Get
        End Property
        Public ReadOnly Property CDRightFase As Material
            Get
                Return Me.ImageToMaterial("SELBETIX.View.CDRightFase.png")
            End Get
        End Property
        ''' <summary>
        ''' Get Camera start position.
        ''' </summary>
        ''' <returns>returns new Point3D</returns>
        Public Overrides ReadOnly Property Camera_Start As Point3D
            Get
                Return New Point3D(0, 0.13445109411260506, 2.66)
            End Get

        End Property

        ''' <summary>
        ''' The arguments are passed to ModelAction as written. This field must stay declared before
        ''' f_actionList, whose initializer reads it. Field initializers run in declaration order,
        ''' so moving it below would put Nothing into the list.
        ''' </summary>
        Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)
        Public Property FirstAction As ModelAction
            Get
                Return f_firstAction
            End Get
            Set(value As ModelAction)
                ' Replacing FirstAction does not touch ActionList; the list keeps its previous
                ' first element.
                f_firstAction = value
                NotifyPropertyChanged("FirstAction")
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
        Private f_actionList As New List(Of ModelAction) From {f_firstAction}
        Public Overrides Property ActionList As List(Of ModelAction)
            Get
                Return f_actionList
            End Get
            Set(value As List(Of ModelAction))
                ' The first element becomes FirstAction. An empty list throws
                ' ArgumentOutOfRangeException and Nothing throws NullReferenceException, in both
                ' cases after f_actionList has already been replaced.
                f_actionList = value
                Me.FirstAction = f_actionList(0)
                NotifyPropertyChanged("ActionList")
            End Set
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
        Dim x_offset As Double
        Public Overrides Property XOffset As Double
            Get
                Return Me.x_offset
            End Get
            Set(value As Double)
                ' The stored value is ten times the input, and the getter returns the stored,
                ' already scaled value. Writing a read value back therefore multiplies it by ten
                ' again. Example: setting 0.02 stores and reads back as 0.2.
                Me.x_offset = value * 10
                NotifyPropertyChanged("XOffset")
            End Set
        End Property
        Dim y_offset As Double
        Public Overrides Property YOffset As Double
            Get
                Return Me.y_offset
            End Get
            Set(value As Double)
                Me.y_offset = value * 10
                NotifyPropertyChanged("YOffset")
            End Set
        End Property
        Dim z_offset As Double
        Public Overrides Property ZOffset As Double
            Get
                Return Me.z_offset
            End Get
            Set(value As Double)
                Me.z_offset = value * 10
                NotifyPropertyChanged("ZOffset")
            End Set
        End Property

        Dim y_angle_model As Double
        Public Overrides Property YAngleModel As Double
            Get
                Return Me.y_angle_model
            End Get
            Set(value As Double)
                If Me.LivePreview Then
                    Me.y_angle_model = value
                    ' The bands use the absolute angle, so turning left or right gives the same
                    ' offsets.
                    If Math.Abs(value) < 40 Then
                        Me.YOffset = Me.CalcValue(0, 40, 0, 0.02, Math.Abs(value))
                        Me.XOffset = 0
                    End If
                    ' Second band, from 40 up to but not including 90: YOffset uses end values
                    ' 0.02 to 0 and XOffset uses 0 to -0.01 over the same limits. Example: 60 and
                    ' -60 both land here, since Math.Abs gives 60 for each.
                    If Math.Abs(value) < 90 AndAlso Math.Abs(value) >= 40 Then
                        Me.YOffset = Me.CalcValue(40, 90, 0.02, 0, Math.Abs(value))
                        Me.XOffset = Me.CalcValue(40, 90, 0, -0.01, Math.Abs(value))
                    End If
                    ' This band has no upper bound. Any angle of 90 or more, such as 200, still
                    ' calls CalcValue with limits 90 and 125 and end values -0.01 and 0, while
                    ' YOffset is zeroed.
                    If Math.Abs(value) >= 90 Then
                        Me.YOffset = 0
                        Me.XOffset = Me.CalcValue(90, 125, -0.01, 0, Math.Abs(value))
                    End If

                    NotifyPropertyChanged("YAngleModel")
                End If
            End Set
        End Property

    End Class
End Namespace
