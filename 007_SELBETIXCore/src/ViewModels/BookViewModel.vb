Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.Helpers.MathHelper

Namespace ViewModels
''' <summary>
''' Preview of a single book with page-edge materials and one open/close action.
''' </summary>
Public Class BookViewModel
    Inherits Model3dViewModel

    ''' <summary>
    ''' Backing value for ShadowTransform. The setter stores any value and always notifies, with no
    ''' LivePreview check, unlike YAngleModel.
    ''' </summary>
    Private f_ShadowTransform As Double

    Public ReadOnly Property Paper As Material
        Get
            ' Every read calls ImageToMaterial again with the resource name. PaperHorizontal below
            ' does the same with its own resource name.
            Return ImageToMaterial("SELBETIX.View.Pages.png")
        End Get
    End Property

    Public ReadOnly Property PaperHorizontal As Material
        Get
            Return ImageToMaterial("SELBETIX.View.PagesHorizontal.png")
        End Get
    End Property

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

    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            Return New Point3D(0.000000000000000419019, -1.88709, -0.100840336134454)
        End Get
    End Property

    ''' <summary>
    ''' Built when the instance is constructed, so FirstAction holds this action until something
    ''' assigns another.
    ''' </summary>
    Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)

    Public Property FirstAction As ModelAction
        Get
            Return f_firstAction
        End Get
        Set(ByVal value As ModelAction)
            ' Replacing FirstAction here leaves f_actionList unchanged, so the list's first entry
            ' can then differ from FirstAction. Only the ActionList setter brings the two back in
            ' step.
            f_firstAction = value
            NotifyPropertyChanged("FirstAction")
        End Set
    End Property

    ''' <summary>
    ''' Field initializers run in declaration order, so f_firstAction is already built when this
    ''' list is made and becomes its single entry. Declaring this field above it would put Nothing
    ''' in the list.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction) From {f_firstAction}

    Public Overrides Property ActionList As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
            f_actionList = value
            ' The list must hold at least one entry. An empty list makes Item(0) throw, and its
            ' first entry becomes FirstAction.
            FirstAction = f_actionList.Item(0)
            NotifyPropertyChanged("ActionList")
        End Set
    End Property


    Private y_angle_model As Double

    ''' <summary>
    ''' Y angle
    ''' </summary>
    Public Overrides Property YAngleModel As Double
        Get
            Return y_angle_model
        End Get
        Set(ByVal Value As Double)
            ' Writes are ignored while LivePreview is off: the angle is not stored and no offsets
            ' change. The offsets depend only on the size of the angle, which is split into bands
            ' at 40, 90 and 125.
            If LivePreview Then
                y_angle_model = Value
                ' Below 40 in size, only YOffset follows the angle, and XOffset is pinned to 0
                ' whatever the sign.
                If Math.Abs(value) < 40 Then
                    YOffset = CalcValue(0, 40, 0, 0.08, Math.Abs(value))
                    XOffset = 0
                End If

                If Math.Abs(value) < 90 AndAlso Math.Abs(value) >= 40 Then
                    YOffset = CalcValue(40, 90, 0.08, 0, Math.Abs(value))
                    XOffset = CalcValue(40, 90, 0, -0.35, Math.Abs(value))
                    ' In the 40 to 90 band, negative angles mirror the horizontal offset to the
                    ' other side.
                    If value < 0 Then XOffset *= -1
                End If

                ' From 90 to 125 inclusive no band matches, so XOffset and YOffset keep whatever
                ' the last write left. For example, writing 100 after 60 leaves the offsets
                ' computed for 60. Above 125, YOffset is 0 and XOffset follows the angle, flipped
                ' for negative values.
                If Math.Abs(value) > 125 Then
                    YOffset = 0
                    XOffset = CalcValue(125, 180, 0, 0.55, Math.Abs(value))
                    If value < 0 Then XOffset *= -1

                End If

                NotifyPropertyChanged("YAngleModel")
            End If
        End Set
    End Property

End Class
End Namespace
