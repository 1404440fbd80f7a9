' Describes one 3D model view state: a fixed starting camera point, two page materials loaded from
' embedded images, shadow and reflection positions, and a list of actions headed by an Open/Close
' action. Most overridden properties store a value and raise NotifyPropertyChanged with their own
' name. YOffset and ZOffset instead hand back the negation of what was stored. Setting ActionList
' also resets FirstAction to the list's first item.
Namespace ViewModels
Public Class ThinBookViewModel
    Inherits Model3dViewModel

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Passes the source straight to the inherited CopyFaces and sets nothing else, so the action
    ''' list and offsets keep their declared defaults.
    ''' </summary>
    Public Sub New(ByVal source As BendedThinBookViewModel)
        CopyFaces(source)
    End Sub

    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            Return New System.Windows.Media.Media3D.Point3D(0, -1.88709, -0.26890756302521)
        End Get
    End Property

    ''' <summary>
    ''' Each read calls ImageToMaterial again with the resource name; nothing is kept in a field
    ''' here.
    ''' </summary>
    Public ReadOnly Property Paper As System.Windows.Media.Media3D.Material
        Get
            Return ImageToMaterial("SELBETIX.View.Pages.png")
        End Get
    End Property

    Public ReadOnly Property PaperHorizontal As System.Windows.Media.Media3D.Material
        Get
            Return ImageToMaterial("SELBETIX.View.PagesHorizontal.png")
        End Get
    End Property
#Region "3D Properties"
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
    Private y_offset As Double
    ''' <summary>
    ''' Stored as given but read back negated: setting 0.25 makes the getter return -0.25, so
    ''' writing a read value back flips the sign.
    ''' </summary>
    Public Overrides Property YOffset() As Double
        Get
            Return -y_offset
        End Get
        Set(ByVal value As Double)
            y_offset = value
            NotifyPropertyChanged("YOffset")
        End Set
    End Property
    Private z_offset As Double
    Public Overrides Property ZOffset() As Double
        Get
            Return -z_offset
        End Get
        Set(ByVal value As Double)
            z_offset = value
            NotifyPropertyChanged("ZOffset")
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Field initializers run in declaration order, so this action exists before f_actionList below
    ''' is built from it; swapping the two declarations would put Nothing in the list.
    ''' </summary>
    Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)
    Public Property FirstAction() As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            ' Only the field changes here; item 0 of ActionList is left as it was, so the two can
            ' differ after this setter.
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property
    Private f_actionList As New List(Of ModelAction) From {f_firstAction}
    Public Overrides Property ActionList() As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            ' The list is stored before Item(0) is read, so an empty list throws
            ' ArgumentOutOfRangeException after f_actionList has already been replaced, and
            ' FirstAction is then left unchanged. The FirstAction notification fires before the
            ' ActionList one.
            f_actionList = value
            Me.FirstAction = f_actionList.Item(0)
            NotifyPropertyChanged("ActionList")
        End Set
    End Property
#Region "Shadow"

    Private f_shadowPosition As System.Windows.Media.Media3D.Point3D
    Public Overrides Property ShadowPosition() As System.Windows.Media.Media3D.Point3D
        Get
            Return f_shadowPosition
        End Get
        Set(ByVal value As System.Windows.Media.Media3D.Point3D)
            f_shadowPosition = value
            NotifyPropertyChanged("ShadowPosition")
        End Set
    End Property

    Private f_AngelX As Double
    Public Overrides Property ShadowAngelX As Double
        Get
            Return f_AngelX
        End Get
        Set(ByVal value As Double)
            f_AngelX = value
            NotifyPropertyChanged("ShadowAngelX")
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Reflection Animation variables
    ''' </summary>
    ''' <remarks></remarks>
    Private f_ReflectionPosition As System.Windows.Media.Media3D.Point3D
    Public Overrides Property ReflectionPosition() As System.Windows.Media.Media3D.Point3D
        Get
            Return f_ReflectionPosition
        End Get
        Set(ByVal value As System.Windows.Media.Media3D.Point3D)
            f_ReflectionPosition = value
            NotifyPropertyChanged("ReflectionPosition")
        End Set
    End Property

    Private f_RfOpPosition As System.Windows.Media.Media3D.Point3D
    Public Overrides Property RfOpPosition() As System.Windows.Media.Media3D.Point3D
        Get
            Return f_RfOpPosition
        End Get
        Set(ByVal value As System.Windows.Media.Media3D.Point3D)
            f_RfOpPosition = value
            NotifyPropertyChanged("RfOpPosition")
        End Set
    End Property
End Class
End Namespace
