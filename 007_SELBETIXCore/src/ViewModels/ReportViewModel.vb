Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Namespace ViewModels
''' <summary>
''' Report shape, adding a torus colour and an angle setter that drives the offsets.
''' </summary>
Public Class ReportViewModel
    Inherits Model3dViewModel

    ''' <summary>
    ''' Each read calls ImageToMaterial again with the resource name of the page image, and this
    ''' class keeps no cached material.
    ''' </summary>
    Public ReadOnly Property Paper As System.Windows.Media.Media3D.Material
        Get
            Return ImageToMaterial("SELBETIX.View.Pages.png")
        End Get
    End Property

    ''' <summary>
    ''' Same as Paper but with the horizontal page image. Each read again goes through
    ''' ImageToMaterial.
    ''' </summary>
    Public ReadOnly Property PaperHorizontal As System.Windows.Media.Media3D.Material
        Get
            Return ImageToMaterial("SELBETIX.View.PagesHorizontal.png")
        End Get
    End Property
    ''' <summary>
    ''' A fixed start point for the camera, built anew on each read. The Z component is of the order
    ''' of 1e-16, so it is effectively zero.
    ''' </summary>
    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            Return New System.Windows.Media.Media3D.Point3D(0.336134453781513, -1.88709, 4.19019E-16)
        End Get
    End Property
#Region "Shadow"
    Private f_shadowPosition As System.Windows.Media.Media3D.Point3D
    ''' <summary>
    ''' The setter raises ShadowPosition on every assignment, even when the point is unchanged.
    ''' </summary>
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
    ''' <summary>
    ''' Backed by f_AngelX. Like the other overrides here, the setter notifies on each assignment
    ''' without comparing values.
    ''' </summary>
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
    ''' Field initializers run in textual order, so this field must stay above f_actionList.
    ''' Otherwise the list initializer would capture Nothing instead of this ModelAction.
    ''' </summary>
    Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)
    ''' <summary>
    ''' Setting FirstAction alone does not touch ActionList, so the list and this property can then
    ''' refer to different actions.
    ''' </summary>
    Public Property FirstAction() As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property
    ''' <summary>
    ''' Starts with exactly one entry, the same ModelAction instance that FirstAction holds.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction) From {f_firstAction}
    Public Overrides Property ActionList() As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            ' The ActionList setter raises FirstAction through that property before it raises
            ' ActionList.
            f_actionList = value
            ' The list must be non-empty and not Nothing. Otherwise Item(0) throws after the field
            ' was already assigned.
            Me.FirstAction = f_actionList.Item(0)
            NotifyPropertyChanged("ActionList")
        End Set
    End Property
    Private toros_Color As System.Windows.Media.Color

    ''' <summary>
    ''' Stores the torus colour as given and notifies under the name "TorusCoor", which bindings
    ''' must spell the same way.
    ''' </summary>
    Public Property TorusCoor() As System.Windows.Media.Color
        Get
            Return toros_Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            toros_Color = value
            NotifyPropertyChanged("TorusCoor")
        End Set
    End Property
#Region "3D Properties"
    Private y_angle_model As Double
    Public Overrides Property YAngleModel() As Double
        Get
            Return y_angle_model
        End Get
        Set(ByVal value As Double)
            ' Without LivePreview the value is dropped and no notification is raised.
            If Me.LivePreview Then
                y_angle_model = value
                ' Below 40 in magnitude, YOffset comes from CalcValue on the absolute angle, and
                ' XOffset returns to 0.
                If Math.Abs(value) < 40 Then
                    ' For example, value -25 gives Math.Abs 25, so YOffset = CalcValue(0, 40, 0,
                    ' 0.2, 25) and XOffset becomes 0.
                    YOffset = CalcValue(0, 40, 0, 0.2, Math.Abs(value))
                    XOffset = 0
                End If
                ' From 40 to below 90, only XOffset changes, and YOffset keeps its last
                ' value. From 90 up, neither offset changes.
                If Math.Abs(value) < 90 AndAlso Math.Abs(value) >= 40 Then
                    ' For example, value 60 gives XOffset = CalcValue(40, 90, 0, 0.35, 60).
                    ' YOffset stays whatever the last angle below 40 set.
                    XOffset = CalcValue(40, 90, 0, 0.35, Math.Abs(value))
                End If
                ' Raised for every angle while LivePreview is on, including angles of 90 or more
                ' that change neither offset.
                NotifyPropertyChanged("YAngleModel")
            End If
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Reflection Animation variables
    ''' </summary>
    ''' <remarks></remarks>
    Private f_ReflectionPosition As System.Windows.Media.Media3D.Point3D
    ''' <summary>
    ''' The setter stores the point and raises ReflectionPosition on each assignment.
    ''' </summary>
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
    ''' <summary>
    ''' Same pattern as ReflectionPosition, backed by f_RfOpPosition.
    ''' </summary>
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
