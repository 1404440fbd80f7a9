' Provides the non-Bended paper book model, which converts to and from PaperBendedBookViewModel
' through constructors that pass the source to the inherited CopyFaces. Its page-edge materials
' come from the unscaled pagesWhite images. Spines, ShadowTransform and the shadow and reflection
' values are stored properties that raise change notifications. It keeps one Open/Close action,
' ranging from 0 to 180, as the first element of ActionList, and uses the same starting camera as
' the Bended book.
Imports System.Windows.Media.Media3D
Imports System.Math

Namespace ViewModels
    Public Class PaperBookViewModel : Inherits Model3dViewModel

        Public Sub New()
        End Sub

        Public Sub New(ByVal source As PaperBendedBookViewModel)
            CopyFaces(source)
        End Sub

#Region " Properties "

        ''' <summary>
        ''' Creates a new material on every read with no brush transform, unlike the Bended variant,
        ''' which narrows the brush to 0.28.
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

        Private f_paperSpine As Material
        Public Property PaperSpine() As Material
            Get
                Return f_paperSpine
            End Get
            Set(ByVal value As Material)
                ' Uses a reference comparison, so assigning the same instance again raises no
                ' notification.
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


        ''' <summary>
        ''' Identical to the starting point in PaperBendedBookViewModel.
        ''' </summary>
        Public Overrides ReadOnly Property Camera_Start() As Point3D
            Get
                Return New Point3D(X:=4.19019E-16, Y:=-1.88709, Z:=-0.10084033613445378)
            End Get
        End Property


        ''' <summary>
        ''' Created before any constructor body runs, and is the same instance as element 0 of
        ''' f_actionList.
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

        Private f_ShadowTransform As Double
        ''' <summary>
        ''' Of the four paper models here, only this one overrides ShadowTransform. Like the other
        ''' shadow and reflection values, it notifies on every assignment.
        ''' </summary>
        Public Overrides Property ShadowTransform() As Double
            Get
                Return f_ShadowTransform
            End Get
            Set(ByVal value As Double)
                f_ShadowTransform = value
                NotifyPropertyChanged("ShadowTransform")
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
