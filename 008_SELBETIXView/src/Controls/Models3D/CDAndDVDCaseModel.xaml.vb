' A WPF user control that shows a 3D CD/DVD case and lets the mouse zoom, pan and rotate it, with
' a shadow and a reflection that can be switched on. Each mouse handler sets the view model's
' LivePreview to True while it changes the transforms or camera, then puts the earlier value back.
' The reflection is built by AddReflection, which both the Loaded handler and the reflection
' viewport's visibility change call. It does nothing until Loaded has set is_Loaded and the
' viewport is visible.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Media3D
Imports System.Windows.Media
Imports SELBETIX.Core.ViewModels
Imports System.Windows.Media.Effects
Imports SELBETIX.Core

Namespace Controls.Models3D
    ''' <summary>
    ''' Interaction logic for CDAndDVDCaseModel.xaml
    ''' </summary>
    Partial Public Class CDAndDVDCaseModel
        Inherits System.Windows.Controls.UserControl
        ''' <summary>
        ''' Last mouse point seen by the drag handlers. It is updated only while a button is held,
        ''' so the first step of a new drag compares against where the previous drag ended.
        ''' </summary>
        Dim position As Point

        Public ReadOnly Property Model() As CDAndDVDCaseViewModel
            Get
                Return TryCast(Me.DataContext, CDAndDVDCaseViewModel)
            End Get
        End Property

        Public shadowModel As ShadowEffect


        Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
            ' Events whose delta is 200 or more either way are ignored. A standard 120 notch
            ' passes and changes every axis by 0.2.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                ' LivePreview is saved and restored so the zoom runs with it True without changing
                ' its value for other code.
                Dim livePrev = Model.LivePreview
                Model.LivePreview = True
                If e.Delta > 0 Then
                    ScaleTransform.ScaleY += 0.2
                    ScaleTransform.ScaleX += 0.2
                    ScaleTransform.ScaleZ += 0.2
                Else
                    ScaleTransform.ScaleY -= 0.2
                    ScaleTransform.ScaleX -= 0.2
                    ScaleTransform.ScaleZ -= 0.2
                End If
                ' Clamps the result. For example, 1.9 + 0.2 = 2.1 drops back to 2.
                CheckScale()
                Model.LivePreview = livePrev
            End If
        End Sub

        Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim livePrev = Model.LivePreview
            Model.LivePreview = True
            If e.MiddleButton = MouseButtonState.Pressed Then
                Dim pos As Point = Mouse.GetPosition(Me)
                ' The larger of the horizontal and vertical moves wins. Horizontal drags shift the
                ' camera along X and vertical drags along Z, always by 0.05 per event however far
                ' the mouse went.
                If Math.Abs(pos.X - position.X) > Math.Abs(pos.Y - position.Y) Then
                    If pos.X > position.X Then
                        Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                    End If
                Else
                    If pos.Y > position.Y Then
                        Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                    End If
                End If
                ' Stored so the next event measures its direction from this point.
                position = pos
            End If

            ' Left drags rotate in fixed 1.5 degree steps per event. The equality test skips
            ' events that report no movement.
            If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
                Dim pos As Point = Mouse.GetPosition(Me)
                If Math.Abs(pos.X - position.X) > Math.Abs(pos.Y - position.Y) Then
                    If pos.X > position.X Then
                        rotX.Angle += 1.5
                    Else
                        rotX.Angle -= 1.5
                    End If
                Else
                    ' When |dx| equals |dy|, rotZ steps as well as rotY.
                    If Math.Abs(pos.X - position.X) = Math.Abs(pos.Y - position.Y) Then
                        If pos.X > position.X Then
                            rotZ.Angle += 1.5
                        Else
                            rotZ.Angle -= 1.5
                        End If
                    End If
                    If pos.Y > position.Y Then
                        rotY.Angle += 1.5
                    Else
                        rotY.Angle -= 1.5
                    End If
                End If
                ' Shared with the middle-button branch, so holding both buttons makes the second
                ' branch compare against the point the first just stored.
                position = pos
            End If
            Model.LivePreview = livePrev
        End Sub


        ''' <summary>
        ''' Only ScaleY is tested; the wheel changes all three axes together so they stay equal.
        ''' Above 2 the scale drops back to 2, below 0.1 it is held at 0.1.
        ''' </summary>
        Public Function CheckScale() As Object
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

        Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' A new ShadowEffect is built from the current DataContext on each check. It is kept
            ' in shadowModel so that Unchecked removes this exact instance.
            shadowModel = New ShadowEffect(DataContext)
            ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub

        Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' Removal happens only if the stored instance is in the viewport, for example not when
            ' no check has happened yet.
            If ZAM3DViewport3D.Children.Contains(shadowModel) Then
                ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub

        ''' <summary>
        ''' Set once in UserControl_Loaded. It keeps visibility changes before loading from building
        ''' the reflection.
        ''' </summary>
        Dim is_Loaded As Boolean

        Public Sub AddReflection()
            If reflectionViewPort.Visibility = System.Windows.Visibility.Visible AndAlso is_Loaded Then
                Dim effect As New ReflectionEffect
                ' The reflection groups get copies of the main groups' current children. Later
                ' changes to the originals show up only after AddReflection runs again.
                SecondActionRef.Children = SecondActionModel.Children.CloneCurrentValue
                NoActionRef.Children = NoActionModel.Children.CloneCurrentValue
                SpineBoxRef.Children = SpineBoxModel.Children.CloneCurrentValue

                ' Opacity for the first group only. A strength of 0.5 gives (2.5 − 1) / 3 = 0.5.
                ' Above 0.8 it is fixed at 0.98, and below 0.2 it is 0. The other groups use the
                ' raw strength.
                Dim power = (5 * TryCast(Me.DataContext, Model3dViewModel).ReflectionStrength - 1) / 3
                If TryCast(Me.DataContext, Model3dViewModel).ReflectionStrength > 0.8 Then
                    power = 0.98
                End If
                If TryCast(Me.DataContext, Model3dViewModel).ReflectionStrength < 0.2 Then
                    power = 0
                End If
                FirstActionRef.Children = FirstActionModel.Children.CloneCurrentValue
                Dim viewModel = TryCast(Me.DataContext, Model3dViewModel)
                effect.AddOpacityMask(FirstActionRef, power, viewModel.BackgroundColor)
                effect.AddOpacityMask(SecondActionRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
                effect.AddOpacityMask(NoActionRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
                effect.AddOpacityMask(SpineBoxRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)

                ' Both boxes get the same material resource on every call, before the masks are
                ' added to Box1 and Box2.
                Box11.Material = Me.FindResource("Model3DGroup_1_2")
                Box21.Material = Me.FindResource("Model3DGroup_1_2")
                effect.AddOpacityMask(Box1, viewModel.ReflectionStrength, viewModel.BackgroundColor)
                effect.AddOpacityMask(Box2, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            End If
        End Sub
        ''' <summary>
        ''' Runs on every visibility change. AddReflection's own check means it builds only when the
        ''' viewport becomes visible after loading.
        ''' </summary>
        Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub

        Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Set before the call so the first AddReflection can pass its loaded check.
            is_Loaded = True
            AddReflection()
        End Sub
    End Class
End Namespace
