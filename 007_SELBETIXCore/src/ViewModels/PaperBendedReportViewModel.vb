' Provides the Bended variant of the paper report model. It is built from a PaperReportViewModel
' by passing that model to the inherited CopyFaces and copying its TorusCoor color. It shares the
' scaled page-edge materials, the single Open/Close action list and the notifying shadow and
' reflection values of PaperBendedBookViewModel, but has no spine materials. SkewShadow changes
' only while LivePreview is True, and it also updates TansformSkewShadow.
Imports System.Windows.Media.Media3D

Namespace ViewModels
    Public Class PaperBendedReportViewModel : Inherits Model3dViewModel

        Public Sub New()
        End Sub

        Public Sub New(ByVal source As PaperReportViewModel)
            CopyFaces(source)
            ' Assigned through the property setter, so a TorusCoor notification is raised during
            ' construction.
            TorusCoor = source.TorusCoor
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Backing field for TorusCoor, declared apart from its property.
        ''' </summary>
        Dim toros_Color As System.Windows.Media.Color

        ''' <summary>
        ''' Builds a new material on every read, with the brush scaled to 0.28 horizontally about
        ''' (0.47, 0), the same as in the Bended book.
        ''' </summary>
        Public ReadOnly Property Paper() As Material
            Get
                Dim tmp As DiffuseMaterial = ImageToMaterial("SELBETIX.View.pagesWhite1.png")
                tmp.Brush.Transform = New System.Windows.Media.ScaleTransform(scaleX:=0.28, scaleY:=1, centerX:=0.47, centerY:=0)
                Return tmp
            End Get
        End Property

        Public ReadOnly Property PaperHorizontal() As Material
            Get
                Dim tmp As DiffuseMaterial = ImageToMaterial("SELBETIX.View.pagesHorizontalWhite1.png")
                Dim tg As New System.Windows.Media.TransformGroup
                tg.Children.Add(New System.Windows.Media.ScaleTransform(scaleX:=1, scaleY:=0.28, centerX:=0.5, centerY:=-0.47))
                tmp.Brush.Transform = tg
                Return tmp
            End Get
        End Property

        ''' <summary>
        ''' Shares X and Z with the PaperReportViewModel start point, but uses Y -1.55 instead of
        ''' -1.88709.
        ''' </summary>
        Public Overrides ReadOnly Property Camera_Start() As Point3D
            Get
                Return New Point3D(X:=-0.09, Y:=-1.55, Z:=4.19019E-16)
            End Get
        End Property

        Public Property TorusCoor() As System.Windows.Media.Color
            Get
                Return toros_Color
            End Get
            Set(ByVal value As System.Windows.Media.Color)
                toros_Color = value
                NotifyPropertyChanged("TorusCoor")
            End Set
        End Property


        ''' <summary>
        ''' Created before any constructor body runs, with range 0 to 180, and is the first element
        ''' of f_actionList below.
        ''' </summary>
        Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)
        Public Property FirstAction() As ModelAction
            Get
                Return f_firstAction
            End Get
            Set(value As ModelAction)
                f_firstAction = value
                NotifyPropertyChanged("FirstAction")
            End Set
        End Property

        Private f_actionList As New List(Of ModelAction) From {f_firstAction}
        Public Overrides Property ActionList() As List(Of ModelAction)
            Get
                Return f_actionList
            End Get
            Set(value As List(Of ModelAction))
                f_actionList = value
                ' An empty list throws ArgumentOutOfRangeException after f_actionList has already
                ' been replaced. FirstAction notifies before ActionList.
                FirstAction = f_actionList(0)
                NotifyPropertyChanged("ActionList")
            End Set
        End Property

        ''' <summary>
        ''' The shadow and reflection values below store the assigned value and notify on every
        ''' assignment, with no LivePreview check.
        ''' </summary>
        Private f_shadowPosition As Point3D
        Public Overrides Property ShadowPosition() As Point3D
            Get
                Return f_shadowPosition
            End Get
            Set(ByVal value As Point3D)
                f_shadowPosition = value
                NotifyPropertyChanged("ShadowPosition")
            End Set
        End Property

        Private f_AngelX As Double
        Public Overrides Property ShadowAngelX() As Double
            Get
                Return f_AngelX
            End Get
            Set(value As Double)
                f_AngelX = value
                NotifyPropertyChanged("ShadowAngelX")
            End Set
        End Property

        Private f_ShadowRotate As Double
        Public Property ShadowRotate() As Double
            Get
                Return f_ShadowRotate
            End Get
            Set(value As Double)
                f_ShadowRotate = value
                NotifyPropertyChanged("ShadowRotate")
            End Set
        End Property

        Private f_ReflectionPosition As Point3D
        Public Overrides Property ReflectionPosition() As Point3D
            Get
                Return f_ReflectionPosition
            End Get
            Set(ByVal value As Point3D)
                f_ReflectionPosition = value
                NotifyPropertyChanged("ReflectionPosition")
            End Set
        End Property

        Private f_RfOpPosition As Point3D
        Public Overrides Property RfOpPosition() As Point3D
            Get
                Return f_RfOpPosition
            End Get
            Set(ByVal value As Point3D)
                f_RfOpPosition = value
                NotifyPropertyChanged("RfOpPosition")
            End Set
        End Property

        ''' <summary>
        ''' Holds the negation of the last value accepted by SkewShadow.
        ''' </summary>
        Dim skew_Shadow As Double

        ''' <summary>
        ''' An accepted value is stored negated, and TansformSkewShadow gets its absolute value
        ''' divided by 500. For example, 100 stores -100 and sets 0.2, and -100 also sets 0.2. While
        ''' LivePreview is False, the assignment changes nothing and raises no notification.
        ''' </summary>
        Public Overrides Property SkewShadow() As Double
            Get
                Return skew_Shadow
            End Get
            Set(ByVal value As Double)
                If LivePreview Then
                    skew_Shadow = -value
                    TansformSkewShadow = System.Math.Abs(value / 500)
                    NotifyPropertyChanged("SkewShadow")
                End If
            End Set
        End Property
#End Region

    End Class
End Namespace
