' Provides the non-Bended paper report model, which converts to and from
' PaperBendedReportViewModel. Both constructors pass the source to the inherited CopyFaces and
' copy TorusCoor through its notifying setter. It uses the unscaled page-edge images and one
' Open/Close action, ranging from 0 to 180, as the first element of ActionList. Its SkewShadow
' uses the same LivePreview check as the Bended report, and, unlike the book models, it has no
' spine materials.
Imports System.Windows.Media.Media3D

Namespace ViewModels
    Public Class PaperReportViewModel : Inherits Model3dViewModel

        Public Sub New()
        End Sub

        Public Sub New(ByVal source As PaperBendedReportViewModel)
            CopyFaces(source)
            ' Goes through the setter, so a TorusCoor notification is raised during construction.
            TorusCoor = source.TorusCoor
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Creates a new material on every read, with no brush transform.
        ''' </summary>
        Public ReadOnly Property Paper() As Material
            Get
                Return ImageToMaterial("SELBETIX.View.pagesWhite.png")
            End Get
        End Property

        Public ReadOnly Property PaperHorizontal() As Material
            Get
                Return ImageToMaterial("SELBETIX.View.pagesHorizontalWhite.png")
            End Get
        End Property

        Dim toros_Color As System.Windows.Media.Color


        Public Overrides ReadOnly Property Camera_Start() As Point3D
            Get
                ' Shares X and Z with the Bended report's start point, but uses Y -1.88709, the
                ' value used by the book models.
                Return New Point3D(X:=-0.09, Y:=-1.88709, Z:=4.19019E-16)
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
        ''' Field initializers run in order, so element 0 is the f_firstAction created just above.
        ''' </summary>
        Private f_actionList As New List(Of ModelAction) From {f_firstAction}
        Public Overrides Property ActionList() As List(Of ModelAction)
            Get
                Return f_actionList
            End Get
            Set(value As List(Of ModelAction))
                f_actionList = value
                ' An empty list throws ArgumentOutOfRangeException after f_actionList has already
                ' been replaced.
                FirstAction = f_actionList(0)
                NotifyPropertyChanged("ActionList")
            End Set
        End Property

        Dim skew_Shadow As Double

        Public Overrides Property SkewShadow() As Double
            Get
                Return skew_Shadow
            End Get
            Set(ByVal value As Double)
                ' For example, 250 stores -250 and sets TansformSkewShadow to 0.5. While
                ' LivePreview is False, nothing is stored or raised.
                If LivePreview Then
                    skew_Shadow = -value
                    TansformSkewShadow = Math.Abs(value / 500)
                    NotifyPropertyChanged("SkewShadow")
                End If
            End Set
        End Property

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

#End Region

    End Class
End Namespace
