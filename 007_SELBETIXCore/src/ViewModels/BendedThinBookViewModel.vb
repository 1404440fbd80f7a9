' View model for a 3D model, built empty or from a ThinBookViewModel that is handed to CopyFaces.
' It supplies a fixed camera start point and two paper materials loaded by ImageToMaterial. Its
' shadow, reflection and offset values each raise PropertyChanged on set, so bound views update.
' The action list starts with one "Open/Close" action, and replacing the list makes its first
' element the FirstAction.
Imports System.Windows.Media.Media3D


Namespace ViewModels
Partial Public Class BendedThinBookViewModel : Inherits Model3dViewModel

    Public Sub New()
    End Sub

    Public Sub New(ByVal source As ThinBookViewModel)
        CopyFaces(source)
    End Sub


    Dim f_ShadowTransform As Double
    Dim y_offset As Double

    Dim z_offset As Double

    ''' <summary>
    ''' Field initializers run in order, so f_actionList below starts holding this same object as
    ''' its only entry.
    ''' </summary>
    Dim f_firstAction As New ModelAction("Open/Close", 0, 0, 180)

    Dim f_actionList As New List(Of ModelAction) From {f_firstAction}

    Dim f_shadowPosition As Point3D
    Dim f_AngelX As Double
    Dim f_ReflectionPosition As Point3D
    Dim f_RfOpPosition As Point3D

    Public Overrides ReadOnly Property Camera_Start() As System.Windows.Media.Media3D.Point3D
        Get
            Return New Point3D((0.0), -1.88709, -0.26890756302521)
        End Get
    End Property

#Region "Материалы"
    Public ReadOnly Property Paper() As System.Windows.Media.Media3D.Material
        Get
            Return Me.ImageToMaterial("SELBETIX.View.Pages.png")
        End Get

    End Property
    Public ReadOnly Property PaperHorizontal() As System.Windows.Media.Media3D.Material
        Get
            Return Me.ImageToMaterial("SELBETIX.View.PagesHorizontal.png")
        End Get

    End Property

#End Region


    ''' <summary>
    ''' Each setter stores the value and then passes the property's own name to
    ''' NotifyPropertyChanged; that string must match the property name for bindings to refresh.
    ''' </summary>
    Public Overrides Property ShadowTransform() As Double
        Get
            Return f_ShadowTransform
        End Get
        Set(ByVal value As Double)
            f_ShadowTransform = value
            MyBase.NotifyPropertyChanged("ShadowTransform")
        End Set
    End Property

    Public Overrides Property YOffset() As Double
        Get
            ' The getter negates the stored value: setting YOffset to 0.5 reads back as -0.5, so
            ' copying YOffset into itself flips its sign.
            Return -y_offset
        End Get
        Set(ByVal value As Double)
            y_offset = value
            MyBase.NotifyPropertyChanged("YOffset")
        End Set
    End Property

    Public Overrides Property ZOffset() As Double
        Get
            ' Same sign flip as YOffset: a stored 0.2 reads back as -0.2.
            Return -z_offset
        End Get
        Set(ByVal value As Double)
            z_offset = value
            MyBase.NotifyPropertyChanged("ZOffset")
        End Set
    End Property

    Public Property FirstAction() As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            f_firstAction = value
            MyBase.NotifyPropertyChanged("FirstAction")
        End Set
    End Property


    Public Overrides Property ActionList() As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            f_actionList = value
            ' Setting FirstAction from element 0 raises FirstAction before ActionList. With an
            ' empty list, the index throws after the field has already been replaced.
            Me.FirstAction = f_actionList(0)
            MyBase.NotifyPropertyChanged("ActionList")
        End Set
    End Property


    Public Overrides Property ShadowPosition() As Point3D
        Get
            Return f_shadowPosition
        End Get
        Set(ByVal value As Point3D)
            f_shadowPosition = value
            MyBase.NotifyPropertyChanged("ShadowPosition")
        End Set
    End Property

    Public Overrides Property ShadowAngelX() As Double
        Get
            Return f_AngelX
        End Get
        Set(ByVal value As Double)
            f_AngelX = value
            MyBase.NotifyPropertyChanged("ShadowAngelX")

        End Set
    End Property

    Public Overrides Property ReflectionPosition() As Point3D
        Get
            Return f_ReflectionPosition
        End Get
        Set(ByVal value As Point3D)
            f_ReflectionPosition = value
            MyBase.NotifyPropertyChanged("ReflectionPosition")
        End Set
    End Property

    Public Overrides Property RfOpPosition() As Point3D
        Get
            Return f_RfOpPosition
        End Get
        Set(ByVal value As Point3D)
            f_RfOpPosition = value
            MyBase.NotifyPropertyChanged("RfOpPosition")
        End Set
    End Property


End Class
End Namespace
