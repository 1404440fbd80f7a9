' Code-behind for a 3D box view that turns mouse input into changes on the scene's transforms and
' camera, and toggles shadow and reflection effects. The wheel scales the model evenly within
' bounds. A middle-button drag pans the camera, and a left-button drag rotates the model through
' rotX, rotY and rotZ. All drag handling shares the last pointer point in the position field. Each
' input handler forces LivePreview on while it changes the scene and then restores the saved
' value.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core

Namespace Controls.Models3D
Public Class BoxModel
    ''' <summary>
    ''' Holds the last pointer point used by both drag branches; it is updated only after a move is
    ''' handled.
    ''' </summary>
    Private position As Point
    Public shadowModel As ShadowEffect

    ''' <summary>
    ''' TryCast gives Nothing instead of throwing when DataContext holds some other type.
    ''' </summary>
    Public ReadOnly Property Model As ViewModels.BoxViewModel
        Get
            Return TryCast(DataContext, ViewModels.BoxViewModel)
        End Get
    End Property

#Region "Mouse Handling"

    Private Sub TrackballDecorator_MouseWheel(sender As Object, e As MouseWheelEventArgs)
        ' Only deltas strictly between -200 and 200 are handled, so a usual 120 notch changes each
        ' axis by 0.2, for example from 1.0 to 1.2, and larger deltas are ignored.
        If (e.Delta < 200 AndAlso e.Delta > -200) Then
            Dim preview As Boolean = CType(Model, ViewModels.Model3dViewModel).LivePreview
            CType(Model, ViewModels.Model3dViewModel).LivePreview = True
            If e.Delta > 0 Then
                ScaleTransform.ScaleY += 0.2
                ScaleTransform.ScaleX += 0.2
                ScaleTransform.ScaleZ += 0.2
            Else
                ScaleTransform.ScaleY -= 0.2
                ScaleTransform.ScaleX -= 0.2
                ScaleTransform.ScaleZ -= 0.2
            End If
            ' Clamping after the step keeps the scale between 0.1 and 2 whichever way the wheel
            ' turned.
            CheckScale()
            CType(Model, ViewModels.Model3dViewModel).LivePreview = preview
        End If
    End Sub

    Private Sub TrackballDecorator_MouseMove(sender As Object, e As MouseEventArgs)
        ' LivePreview is saved and forced on for every move, even with no button held, and
        ' restored at the end.
        Dim preview As Boolean = CType(Model, ViewModels.Model3dViewModel).LivePreview
        CType(Model, ViewModels.Model3dViewModel).LivePreview = True
        If (e.MiddleButton = MouseButtonState.Pressed) Then

            Dim position As Point = Mouse.GetPosition(Me)
            ' The axis with the larger pointer travel wins; moving from (10,10) to (15,12) gives 5
            ' > 2, so the camera's X rises by 0.05, while vertical travel moves the camera along
            ' Z.
            If (Math.Abs(position.X - Me.position.X) > Math.Abs(position.Y - Me.position.Y)) Then
                If (position.X > Me.position.X) Then
                    Camera.Position = New Point3D( _
                        Camera.Position.X + 0.05, _
                        Camera.Position.Y, _
                        Camera.Position.Z)
                Else
                    Camera.Position = New Point3D( _
                        Camera.Position.X - 0.05, _
                        Camera.Position.Y, _
                        Camera.Position.Z)
                End If
            Else
                If (position.Y > Me.position.Y) Then
                    Camera.Position = New Point3D( _
                        Camera.Position.X, _
                        Camera.Position.Y, _
                        Camera.Position.Z + 0.05)
                Else
                    Camera.Position = New Point3D( _
                        Camera.Position.X, _
                        Camera.Position.Y, _
                        Camera.Position.Z - 0.05)
                End If
            End If
            Me.position = position
        End If

        ' If the middle button is also held, the middle branch has already stored the current
        ' point, so this test fails and no rotation happens in the same event.
        If (e.LeftButton = MouseButtonState.Pressed) AndAlso Mouse.GetPosition(Me) <> Me.position Then
            Dim position As Point = Mouse.GetPosition(Me)
            ' Horizontal travel turns rotX by 1.5; otherwise rotY turns by 1.5. A move from (0,0)
            ' to (3,3) turns both rotZ and rotY by +1.5.
            If (Math.Abs(position.X - Me.position.X) > Math.Abs(position.Y - Me.position.Y)) Then
                If (position.X > Me.position.X) Then
                    rotX.Angle += 1.5
                Else
                    rotX.Angle -= 1.5
                End If
            Else
                ' A move with equal X and Y distance also turns rotZ.
                If Math.Abs(position.X - Me.position.X) = Math.Abs(position.Y - Me.position.Y) Then
                    If (position.X > Me.position.X) Then
                        rotZ.Angle += 1.5
                    Else
                        rotZ.Angle -= 1.5
                    End If
                End If
                If (position.Y > Me.position.Y) Then
                    rotY.Angle += 1.5
                Else
                    rotY.Angle -= 1.5
                End If
            End If
            Me.position = position
        End If
        CType(Model, ViewModels.Model3dViewModel).LivePreview = preview
    End Sub

#End Region

    ''' <summary>
    ''' Tests only ScaleY and writes all three axes, so the scale stays uniform; for example, 1.9 +
    ''' 0.2 = 2.1 falls back to 2, and 0.1 - 0.2 falls back to 0.1.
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
        Return Nothing
    End Function

    Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)
        ' A new shadow is built from the current DataContext on every check and inserted at child
        ' index 1; only the newest one is kept in shadowModel.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Insert(1, shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
        ' The Contains test makes unchecking do nothing when no shadow is in the viewport.
        If ZAM3DViewport3D.Children.Contains(shadowModel) Then
            ZAM3DViewport3D.Children.Remove(shadowModel)
        End If
    End Sub

    ''' <summary>
    ''' Set in the Loaded handler; until then, AddReflection does nothing.
    ''' </summary>
    Dim is_Loaded As Boolean

    Public Sub AddReflection()
        If reflectionViewPort.Visibility = System.Windows.Visibility.Visible AndAlso is_Loaded = True Then
            Dim reflectionModel As New ReflectionEffect
            ' The reflection groups get clones of the model's current children, so later edits to
            ' the model do not show until this runs again.
            Reflection.Children = ModelOpacity.Children.CloneCurrentValue()
            FirstActionRef.Children = FirstActionModel.Children.CloneCurrentValue()
            Dim ViewModel As ViewModels.Model3dViewModel = TryCast(DataContext, ViewModels.Model3dViewModel)
            reflectionModel.AddOpacityMask(Reflection, ViewModel.ReflectionStrength, ViewModel.BackgroundColor)

            ' FirstActionRef is masked only when ReflectionStrength is exactly 0.
            If CType(DataContext, ViewModels.Model3dViewModel).ReflectionStrength = 0 Then
                reflectionModel.AddOpacityMask(FirstActionRef, ViewModel.ReflectionStrength, ViewModel.BackgroundColor)
            End If

        End If
    End Sub

    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Runs on every visibility change; when the viewport becomes hidden, the guard in
        ' AddReflection makes it do nothing.
        AddReflection()
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' The flag is set before the call so that a viewport already visible at load still gets
        ' its reflection.
        is_Loaded = True
        AddReflection()
    End Sub

End Class
End Namespace
