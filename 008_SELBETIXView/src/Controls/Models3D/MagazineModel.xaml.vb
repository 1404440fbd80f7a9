' Hosts an interactive 3D magazine cover: the mouse wheel scales it uniformly, a middle-button
' drag moves the camera and a left-button drag turns three rotation transforms, each step a fixed
' amount chosen by the larger drag direction. Both mouse handlers set the view model's LivePreview
' to True while they change transforms, then restore its previous value. The shared position field
' holds the last pointer point seen during a drag and is the reference for the next step. A shadow
' toggle adds or removes a ShadowEffect in the viewport. AddReflection rebuilds the mirrored
' models once the control has loaded and whenever the reflection viewport's visibility changes.
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Controls.Models3D
Public Partial Class MagazineModel
    Inherits UserControl
    Public ReadOnly Property Model As MagazineViewModel
        Get
            Return TryCast(Me.DataContext, MagazineViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Last pointer position relative to this control, updated only while the middle or left button
    ''' is held; before any drag it is (0,0).
    ''' </summary>
    Private position As Point
    ''' <summary>
    ''' Replaced on each check, so unchecking removes only the most recently added shadow.
    ''' </summary>
    Public shadowModel As ShadowEffect
    Private Sub TrackballDecorator_MouseWheel(sender As Object, e As MouseWheelEventArgs)
        ' Only wheel deltas strictly between -200 and 200 act; each event changes all three scale
        ' axes by 0.2, so 1.0 becomes 1.2 after one forward step.
        If e.Delta < 200 AndAlso e.Delta > -200 Then
            ' instead of pushing the camera away we just resize the cover
            Dim oldPreview As Boolean = DirectCast(Model, Model3dViewModel).LivePreview
            DirectCast(Model, Model3dViewModel).LivePreview = True
            If e.Delta > 0 Then
                ScaleTransform.ScaleY = ScaleTransform.ScaleY + 0.2
                ScaleTransform.ScaleX = ScaleTransform.ScaleX + 0.2
                ScaleTransform.ScaleZ = ScaleTransform.ScaleZ + 0.2
            Else
                ScaleTransform.ScaleY = ScaleTransform.ScaleY - 0.2
                ScaleTransform.ScaleX = ScaleTransform.ScaleX - 0.2
                ScaleTransform.ScaleZ = ScaleTransform.ScaleZ - 0.2
            End If
            CheckScale()
            ' Restores the earlier LivePreview value after clamping, so the temporary True lasts
            ' only for this change.
            DirectCast(Model, Model3dViewModel).LivePreview = oldPreview
        End If
    End Sub
    Private Sub TrackballDecorator_MouseMove(sender As Object, e As MouseEventArgs)
        Dim oldPreview As Boolean = DirectCast(Model, Model3dViewModel).LivePreview
        DirectCast(Model, Model3dViewModel).LivePreview = True
        ' Middle button is the translation button
        If e.MiddleButton = MouseButtonState.Pressed Then
            Dim Mousepos = Mouse.GetPosition(Me)
            ' The axis with the larger movement wins; a tie goes to the vertical branch, which
            ' moves the camera along Z, not Y.
            If Math.Abs(Mousepos.X - position.X) > Math.Abs(Mousepos.Y - position.Y) Then
                If Mousepos.X > position.X Then
                    Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                Else
                    Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                End If
            Else
                If Mousepos.Y > position.Y Then
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                Else
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                End If
            End If
            position = Mousepos
        End If
        ' Skipped when the pointer has not moved, so holding the button still changes no angle.
        If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
            Dim Mousepos = Mouse.GetPosition(Me)
            If Math.Abs(Mousepos.X - position.X) > Math.Abs(Mousepos.Y - position.Y) Then
                If Mousepos.X > position.X Then
                    rotX.Angle += 1.5
                Else
                    rotX.Angle -= 1.5
                End If
            Else
                ' An exact diagonal, such as a move of (+3,+3), also turns rotZ by 1.5 before rotY
                ' is turned by 1.5 below.
                If Math.Abs(Mousepos.X - position.X) = Math.Abs(Mousepos.Y - position.Y) Then
                    If Mousepos.X > position.X Then
                        rotZ.Angle += 1.5
                    Else
                        rotZ.Angle -= 1.5
                    End If
                End If
                If Mousepos.Y > position.Y Then
                    rotY.Angle += 1.5

                Else
                    rotY.Angle -= 1.5

                End If
            End If
            position = Mousepos
        End If
        DirectCast(Model, Model3dViewModel).LivePreview = oldPreview
    End Sub
    ''' <summary>
    ''' Keeps the uniform scale between 0.1 and 2, checking only ScaleY because all three axes
    ''' always move together. Going up from 0.9: 1.9 + 0.2 = 2.1, which is set back to 2.
    ''' </summary>
    Public Function CheckScale()
        If ScaleTransform.ScaleY > 2 Then
            ScaleTransform.ScaleY = 2
            ScaleTransform.ScaleX = 2
            ScaleTransform.ScaleZ = 2
        End If
        If ScaleTransform.ScaleY < 0.1 Then
            ScaleTransform.ScaleY = 0.1
            ScaleTransform.ScaleX = 0.1
            ScaleTransform.ScaleZ = 0.1
        End If
    End Function
    Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)
        ' Builds a new ShadowEffect from the current DataContext each time the box is checked.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
        ' Removes the shadow only if it is currently in the viewport.
        If ZAM3DViewport3D.Children.Contains(shadowModel) Then ZAM3DViewport3D.Children.Remove(shadowModel)
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Set by the Loaded handler; until then AddReflection does nothing, even if IsVisibleChanged
    ''' fires first.
    ''' </summary>
    Private is_Loaded As Boolean
    Public Sub AddReflection()
        If reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded Then
            Dim reflection As New ReflectionEffect()
            ' Copies the current children of each source model into the reflection groups, so the
            ' mirror holds a snapshot taken now instead of sharing the source collections.
            NoOpacityRef.Children = NoOpacityModel.Children.CloneCurrentValue
            OpacityRef.Children = OpacityModel.Children.CloneCurrentValue
            Dim vm = TryCast(Me.DataContext, Model3dViewModel)
            reflection.AddOpacityMask(OpacityRef, vm.ReflectionStrength, vm.BackgroundColor)
            ' The NoOpacityRef copy also gets the mask, but only when ReflectionStrength is
            ' exactly 0.
            If TryCast(Me.DataContext, Model3dViewModel).ReflectionStrength = 0 Then
                reflection.AddOpacityMask(NoOpacityRef, vm.ReflectionStrength, vm.BackgroundColor)
            End If
        End If
    End Sub
    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        AddReflection()
    End Sub
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        is_Loaded = True
        ' Builds the reflection now that loading is done, covering a viewport that was already
        ' visible before Loaded.
        AddReflection()
    End Sub
End Class
End Namespace
