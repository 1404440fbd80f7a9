' Describes a second 3D model view state with its own starting camera point, XOffset and ZOffset
' that read back negated, shadow and reflection positions, and an action list headed by an
' Open/Close action and kept in step with FirstAction. It also derives spine widths and two
' reflection angles from the inherited ZAngleCamera and XAngleCamera. These are read-only and
' computed on every read, and this class raises no change notification for them.
Namespace ViewModels
Public Class WideBoxViewModel
    Inherits Model3dViewModel


    Public Overrides ReadOnly Property Camera_Start As System.Windows.Media.Media3D.Point3D
        Get
            Return New System.Windows.Media.Media3D.Point3D(-0.0840336134453782, -1.88709, -0.3529411764705882)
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
    Private x_offset As Double
    ''' <summary>
    ''' Getter negates the stored value: setting 1.5 reads back as -1.5.
    ''' </summary>
    Public Overrides Property XOffset() As Double
        Get
            Return -x_offset
        End Get
        Set(ByVal value As Double)
            x_offset = value
            NotifyPropertyChanged("XOffset")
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
    Private f_firstAction As New ModelAction("Open/Close", 0, 0, 180)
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
    ''' Built from f_firstAction, which is initialized first because it is declared above; the
    ''' setter below throws on an empty list after replacing the field.
    ''' </summary>
    Private f_actionList As New List(Of ModelAction) From {f_firstAction}
    Public Overrides Property ActionList() As List(Of ModelAction)
        Get
            Return f_actionList
        End Get
        Set(ByVal value As List(Of ModelAction))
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

    Public ReadOnly Property LSpineWidth() As Double
        Get
            ' Zero whenever the camera Z angle is positive. Z 0 gives 75 and Z -20 gives 75 + 18 =
            ' 93. Below -36 the slope changes from 0.9 to 2, so Z -40 gives 75 + 80 = 155, and the
            ' value jumps from 107.4 at -36 to just over 147 just below it.
            If ZAngleCamera > 0 Then
                Return 0
            ElseIf ZAngleCamera < -36 Then
                Return 75 - (ZAngleCamera) * 2.0
            Else
                Return 75 - (ZAngleCamera) * 0.9
            End If
        End Get
    End Property
    ''' <summary>
    ''' Zero for a negative Z angle. Example: Z 20 gives 93, and Z 36 gives 107.4. Above 36 the slope
    ''' changes from 0.9 to 2, so Z 40 gives 155.
    ''' </summary>
    Public ReadOnly Property RSpineWidth() As Double
        Get
            ' At exactly Z 0 neither zero branch is taken here or in LSpineWidth, so both widths
            ' return 75; at any other angle one of the two is 0.
            If ZAngleCamera < 0 Then
                Return 0
            ElseIf ZAngleCamera > 36 Then
                Return 75 + (ZAngleCamera * 2)
            Else
                Return 75 + (ZAngleCamera * 0.9)
            End If
        End Get
    End Property

    Public ReadOnly Property ZReflectionAngleCamera() As Double
        Get
            ' Beyond 70 either way the result is 0, while exactly 70 or -70 still uses the
            ' formula. Otherwise both branches reduce to Z / 12 - X / 100, so Z 24 with X 50 gives
            ' 2 - 0.5 = 1.5, and Z -24 gives -2.5.
            If ZAngleCamera > 70 Or ZAngleCamera < -70 Then
                Return 0
            End If
            If ZAngleCamera > 0 Then
                Return Math.Abs(ZAngleCamera) / 12 - XAngleCamera / 100
            Else
                Return -Math.Abs(ZAngleCamera) / 12 - XAngleCamera / 100
            End If
        End Get
    End Property

    Public ReadOnly Property NZReflectionAngleCamera() As Double
        Get
            ' Same cut-off at 70 and -70, but the Z term has the opposite sign: -Z / 12 - X / 100,
            ' so Z 24 with X 50 gives -2.5. Summed with ZReflectionAngleCamera the Z terms cancel,
            ' leaving -X / 50.
            If ZAngleCamera > 70 Or ZAngleCamera < -70 Then
                Return 0
            End If
            If ZAngleCamera > 0 Then
                Return -Math.Abs(ZAngleCamera) / 12 - XAngleCamera / 100
            Else
                Return +Math.Abs(ZAngleCamera) / 12 - XAngleCamera / 100
            End If
        End Get
    End Property

End Class
End Namespace
