' Provides the Bended variant of the paper book model. It can be built from a PaperBookViewModel
' by passing that model to the inherited CopyFaces, and PaperBookViewModel has the matching
' reverse constructor. The page-edge materials are rebuilt from embedded images on every read,
' with the brush scaled to a 0.28 strip. Spines and the shadow and reflection values are stored
' properties that raise change notifications. Each instance creates one Open/Close action, ranging
' from 0 to 180, as the first element of ActionList, and replacing ActionList points FirstAction
' at the new first element.
Imports System.Windows.Media.Media3D
Imports System.Math

Namespace ViewModels
    Public Class PaperBendedBookViewModel : Inherits Model3dViewModel

        Public Sub New()
        End Sub

        Public Sub New(ByVal source As PaperBookViewModel)
            CopyFaces(source)
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Reading this throws NullReferenceException if Front is not a DiffuseMaterial, because
        ''' the inner TryCast yields Nothing before .Brush is read. If the brush is not an
        ''' ImageBrush, the outer cast yields Nothing and the same exception follows.
        ''' </summary>
        Public ReadOnly Property FrontSource As System.Windows.Media.ImageSource
            Get

                Return TryCast(TryCast(Front, DiffuseMaterial).Brush, System.Windows.Media.ImageBrush).ImageSource
            End Get
        End Property

        ''' <summary>
        ''' Creates a new DiffuseMaterial on every read, so each binding gets its own instance. The
        ''' brush is shrunk horizontally to 0.28 about the point (0.47, 0), and its height is left
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property Paper() As Material
            Get
                Dim tmp As DiffuseMaterial = ImageToMaterial("SELBETIX.View.pagesWhite1.png")
                tmp.Brush.Transform = New System.Windows.Media.ScaleTransform(scaleX:=0.28, scaleY:=1, centerX:=0.47, centerY:=0)
                Return tmp
            End Get
        End Property

        ''' <summary>
        ''' Matches Paper for the horizontal edge image, but applies the 0.28 scale vertically about
        ''' (0.5, -0.47). The transform is wrapped in a TransformGroup with a single child.
        ''' </summary>
        Public ReadOnly Property PaperHorizontal() As Material
            Get
                Dim tmp As DiffuseMaterial = ImageToMaterial("SELBETIX.View.pagesHorizontalWhite1.png")
                Dim tg As New System.Windows.Media.TransformGroup
                tg.Children.Add(New System.Windows.Media.ScaleTransform(scaleX:=1, scaleY:=0.28, centerX:=0.5, centerY:=-0.47))
                tmp.Brush.Transform = tg
                Return tmp
            End Get
        End Property

        Private f_paperSpine As Material
        Public Property PaperSpine() As Material
            Get
                Return f_paperSpine
            End Get
            Set(ByVal value As Material)
                ' Uses a reference comparison, so assigning the same Material instance again
                ' raises no notification.
                If value IsNot f_paperSpine Then
                    f_paperSpine = value
                    NotifyPropertyChanged("PaperSpine")
                End If
            End Set
        End Property

        Private f_hardSpine As Material
        Public Property HardSpine() As Material
            Get
                Return f_hardSpine
            End Get
            Set(ByVal value As Material)
                If value IsNot f_hardSpine Then
                    f_hardSpine = value
                    NotifyPropertyChanged("HardSpine")
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property Camera_Start() As Point3D
            Get
                ' Returns a new Point3D on each read. The point is identical to the one in
                ' PaperBookViewModel.
                Return New Point3D(X:=4.19019E-16, Y:=-1.88709, Z:=-0.10084033613445378)
            End Get
        End Property

        ''' <summary>
        ''' Created during field initialization, before any constructor body runs, with value 0 in
        ''' the range 0 to 180. It is built with the parameterized constructor, so its Bended is
        ''' True and its LivePreview is False.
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

        ''' <summary>
        ''' Field initializers run in declaration order, so f_firstAction already exists here, and
        ''' element 0 of the list is the same instance as FirstAction.
        ''' </summary>
        Private f_actionList As New List(Of ModelAction) From {f_firstAction}
        Public Overrides Property ActionList() As List(Of ModelAction)
            Get
                Return f_actionList
            End Get
            Set(value As List(Of ModelAction))
                f_actionList = value
                ' Keeps FirstAction pointing at element 0 of the new list, and raises FirstAction
                ' before ActionList. An empty list throws ArgumentOutOfRangeException and Nothing
                ' throws NullReferenceException, in both cases after f_actionList has already been
                ' replaced.
                FirstAction = f_actionList(0)
                NotifyPropertyChanged("ActionList")

            End Set
        End Property

        ''' <summary>
        ''' This and the shadow and reflection values below store the assigned value and notify on
        ''' every assignment, with no LivePreview check.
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
        ''' <summary>
        ''' Declared here rather than overriding a base member, unlike the neighbouring shadow
        ''' properties.
        ''' </summary>
        Public Property ShadowRotate() As Double
            Get
                Return f_ShadowRotate
            End Get
            Set(value As Double)
                f_ShadowRotate = value
                NotifyPropertyChanged("ShadowRotate")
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

#End Region

    End Class
End Namespace
