Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels

Namespace Controls.Models3D

    ''' <summary>
    ''' Interaction logic for DVDCaseModel.xaml
    ''' </summary>
    Public Class DVDCaseModel

        ''' <summary>
        ''' The position.
        ''' </summary>
        Private position As Point

        ''' <summary>
        ''' The shadow 3d model.
        ''' </summary>
        Public shadowModel As ShadowEffect

        ''' <summary>
        ''' The is_ loaded.
        ''' </summary>
        Private is_Loaded As Boolean

        ''' <summary>
        ''' Gets the model.
        ''' </summary>
        Public ReadOnly Property Model() As DVDCaseViewModel
            Get
                Return TryCast(DataContext, DVDCaseViewModel)
            End Get
        End Property

        ''' <summary>
        ''' The trackball decorator_ mouse move.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub TrackballDecorator_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseEventArgs)
            ' LivePreview is forced to True for the duration of the drag and put back to its
            ' previous value at the end, so any change it drives is limited to this handler.
            Dim temp As Boolean = Model.LivePreview
            Model.LivePreview = True

            ' Middle-drag pans by a fixed 0.05 per event along the dominant axis of movement.
            ' Horizontal moves the camera on X, but vertical moves it on Z (nearer or farther),
            ' not Y.
            If e.MiddleButton = Input.MouseButtonState.Pressed Then
                Dim newPosition As Point = Mouse.GetPosition(Me)
                If Math.Abs(newPosition.X - position.X) > Math.Abs(newPosition.Y - position.Y) Then
                    If newPosition.X > position.X Then
                        Camera.Position = New Media3D.Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                    Else
                        Camera.Position = New Media3D.Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                    End If
                Else
                    If newPosition.Y > position.Y Then
                        Camera.Position = New Media3D.Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                    Else
                        Camera.Position = New Media3D.Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                    End If
                End If
                ' The same position field serves both buttons, so it is only refreshed while a
                ' button is held.
                position = newPosition
            End If

            ' Left-drag turns the cover 1.5 degrees per event, whatever the distance moved.
            ' Horizontal movement changes rotX and vertical movement changes rotY.
            If e.LeftButton = Input.MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
                Dim newPosition As Point = Mouse.GetPosition(Me)
                If Math.Abs(newPosition.X - position.X) > Math.Abs(newPosition.Y - position.Y) Then
                    If newPosition.X > position.X Then
                        rotX.Angle += 1.5
                    Else
                        rotX.Angle -= 1.5
                    End If
                Else
                    ' Equal deltas also roll the cover around Z, on
                    ' top of the rotY step below.
                    If Math.Abs(newPosition.X - position.X) = Math.Abs(newPosition.Y - position.Y) Then
                        If newPosition.X > position.X Then
                            rotZ.Angle += 1.5
                        Else
                            rotZ.Angle -= 1.5
                        End If
                    End If
                    If newPosition.Y > position.Y Then
                        rotY.Angle += 1.5
                    Else
                        rotY.Angle -= 1.5
                    End If
                End If
                position = newPosition
            End If
            Model.LivePreview = temp
        End Sub

        ''' <summary>
        ''' The trackball decorator_ mouse wheel.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs)
            ' Deltas of 200 or more in either direction are ignored, so a single standard notch of
            ' 120 zooms and larger bursts do nothing.
            If (e.Delta < 200) AndAlso (e.Delta > -200) Then
                Dim temp As Boolean = Model.LivePreview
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
                ' The 0.2 step can leave the range, so the result is clamped straight after.
                CheckScale()

                Model.LivePreview = temp
            End If
        End Sub


        ''' <summary>
        ''' The check scale.
        ''' </summary>
        ''' <returns>
        ''' The <see cref="Boolean"/>.
        ''' </returns>
        Public Function CheckScale() As Boolean
            ' Only ScaleY is tested, which relies on all three axes always being set together. A
            ' step to 2.2 snaps back to 2, and anything under 0.1 is held at 0.1. False means a
            ' clamp happened.
            If ScaleTransform.ScaleY > 2 Then
                ScaleTransform.ScaleY = 2
                ScaleTransform.ScaleX = 2
                ScaleTransform.ScaleZ = 2
                Return False
            ElseIf ScaleTransform.ScaleY < 0.1 Then
                ScaleTransform.ScaleY = 0.1
                ScaleTransform.ScaleX = 0.1
                ScaleTransform.ScaleZ = 0.1
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' The zam 3 d viewport 3 d_ mouse move.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub ZAM3DViewport3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
            If e.RightButton = Input.MouseButtonState.Pressed Then

            End If
        End Sub

        ''' <summary>
        ''' The shadow_ checked.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Each check creates a new ShadowEffect, and the field keeps only the latest one.
            shadowModel = New ShadowEffect(DataContext)
            ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub

        ''' <summary>
        ''' The shadow_ unchecked.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Only the instance held in shadowModel is removed.
            If ZAM3DViewport3D.Children.Contains(shadowModel) Then
                ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub

#Region "Reflection"

        ''' <summary>
        ''' The add reflection.
        ''' </summary>
        Public Sub AddReflection()
            ' Both Loaded and IsVisibleChanged call this method, and it only does work once both
            ' conditions hold. It rebuilds the reflection on every call.
            If reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso is_Loaded Then
                Dim reflection As New ReflectionEffect
                ' The reflection groups get clones, so later edits to the live model are not seen
                ' until this runs again.
                ActionRef.Children = ActionModel.Children.CloneCurrentValue
                NoActionRef.Children = Me.NoActioModel.Children.CloneCurrentValue
                ' DataContext must be a Model3dViewModel here. If it is not, d is Nothing and the
                ' next line throws.
                Dim d = TryCast(DataContext, Model3dViewModel)
                reflection.AddOpacityMask(Me.ActionRef, d.ReflectionStrength, d.BackgroundColor)
                reflection.AddOpacityMask(Me.NoActionRef, d.ReflectionStrength, d.BackgroundColor)
                ' The planes get the transparent material only when ReflectionStrength is
                ' non-zero.
                If (TryCast(DataContext, Model3dViewModel)).ReflectionStrength <> 0 Then
                    Plane1.BackMaterial = CType(Me.FindResource("Model3DGroup_1_2"), System.Windows.Media.Media3D.Material)
                    Plane1.Material = CType(Me.FindResource("Model3DGroup_1_2"), System.Windows.Media.Media3D.Material)
                    Plane2.BackMaterial = CType(Me.FindResource("Model3DGroup_1_2"), System.Windows.Media.Media3D.Material)
                    Plane2.Material = CType(Me.FindResource("Model3DGroup_1_2"), System.Windows.Media.Media3D.Material)
                End If
                reflection.AddOpacityMask(Me.No1, d.ReflectionStrength, d.BackgroundColor)
                reflection.AddOpacityMask(Me.No2, d.ReflectionStrength, d.BackgroundColor)
            End If
        End Sub

        ''' <summary>
        ''' The reflection view port_ is visible changed.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub

        ''' <summary>
        ''' The user control_ loaded.
        ''' </summary>
        ''' <param name="sender">The sender.</param>
        ''' <param name="e">The e.</param>
        Private Sub UserControl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
            ' This flag must be set before AddReflection, or the call below returns without doing
            ' anything.
            Me.is_Loaded = True
            AddReflection()
        End Sub

#End Region

    End Class
End Namespace
