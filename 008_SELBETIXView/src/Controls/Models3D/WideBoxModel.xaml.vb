Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels
Imports System.Windows.Media
Imports SELBETIX.View.MainView
Imports System.Windows.Input

Namespace Controls.Models3D

    ''' <summary>
    ''' Model3d
    ''' </summary>
    Public Class WideBoxModel

        ''' <summary>
        ''' Pointer point from the last drag event; it is only updated while a button is held, so
        ''' the first event of a new drag compares against where the previous drag ended.
        ''' </summary>
        Private position As Point
        ''' <summary>
        ''' Holds the shadow most recently added by Shadow_Checked so Shadow_Unchecked can remove
        ''' that same instance.
        ''' </summary>
        Public shadowModel As ShadowEffect

        ''' <summary>
        ''' Returns Nothing when DataContext is not a WideBoxViewModel.
        ''' </summary>
        Public ReadOnly Property Model() As WideBoxViewModel
            Get
                Return TryCast(DataContext, WideBoxViewModel)
            End Get
        End Property

        ''' <summary>
        ''' Set only by UserControl_Loaded; until then AddReflection does nothing.
        ''' </summary>
        Private is_Loaded As Boolean

        Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
            ' Only deltas strictly between -200 and 200 are handled, so a standard notch of 120
            ' zooms one step while a combined delta of 240 is ignored.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                ' LivePreview is forced True during the scale change and then put back to its
                ' earlier value.
                Dim savedPreview As Boolean = Model.LivePreview
                Model.LivePreview = True
                If e.Delta > 0 Then
                    ' All three axes move together by 0.2 per notch, keeping the scale uniform.
                    ScaleTransform.ScaleY += 0.2
                    ScaleTransform.ScaleX += 0.2
                    ScaleTransform.ScaleZ += 0.2
                Else
                    ScaleTransform.ScaleY -= 0.2
                    ScaleTransform.ScaleX -= 0.2
                    ScaleTransform.ScaleZ -= 0.2
                End If
                ' Example: 1.9 + 0.2 = 2.1 is above 2, so it resets to 2. 0.1 - 0.2 is below
                ' 0.1, so it resets to 0.1.
                CheckScale()
                Model.LivePreview = savedPreview
            End If
        End Sub

        Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim savedPreview As Boolean = Model.LivePreview
            Model.LivePreview = True
            ' The axis with the larger pointer movement wins, ties going to vertical; horizontal
            ' movement shifts the camera along X and vertical along Z, 0.05 per event whatever the
            ' distance. E.g. from (10,10) to (11,14) Y dominates and grew, so Z rises by 0.05.
            If e.MiddleButton = Input.MouseButtonState.Pressed Then
                Dim currentPosition As Point = Mouse.GetPosition(Me)
                If Math.Abs(currentPosition.X - position.X) > Math.Abs(currentPosition.Y - position.Y) Then
                    If currentPosition.X > position.X Then
                        Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                    End If
                Else
                    If currentPosition.Y > position.Y Then
                        Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                    End If
                End If
                position = currentPosition
            End If
            ' Rotation runs only when the pointer actually moved, 1.5 per event.
            If e.LeftButton = Input.MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
                Dim currentPosition As Point = Mouse.GetPosition(Me)
                If Math.Abs(currentPosition.X - position.X) > Math.Abs(currentPosition.Y - position.Y) Then
                    If currentPosition.X > position.X Then
                        rotX.Angle += 1.5
                    Else
                        rotX.Angle -= 1.5
                    End If
                Else
                    ' An exact diagonal turns rotZ as well as rotY. E.g. (10,10) to (12,12): X
                    ' grew so rotZ +1.5, Y grew so rotY +1.5; (10,10) to (13,11) only adds 1.5 to
                    ' rotX.
                    If Math.Abs(currentPosition.X - position.X) = Math.Abs(currentPosition.Y - position.Y) Then
                        If currentPosition.X > position.X Then
                            rotZ.Angle += 1.5
                        Else
                            rotZ.Angle -= 1.5
                        End If
                    End If
                    If currentPosition.Y > position.Y Then
                        rotY.Angle += 1.5
                    Else
                        rotY.Angle -= 1.5
                    End If
                End If
                position = currentPosition
            End If
            ' Restores LivePreview whether or not any button was pressed.
            Model.LivePreview = savedPreview
        End Sub
        ''' <summary>
        ''' Uses ScaleY alone as the reference and resets all three axes; returns False when a clamp
        ''' happened, True when already within 0.1 to 2.
        ''' </summary>
        Public Function CheckScale() As Boolean
            If ScaleTransform.ScaleY > 2 Then
                ScaleTransform.ScaleY = 2
                ScaleTransform.ScaleX = 2
                ScaleTransform.ScaleZ = 2
                Return False
            End If

            If ScaleTransform.ScaleY < 0.1 Then
                ScaleTransform.ScaleY = 0.1
                ScaleTransform.ScaleX = 0.1
                ScaleTransform.ScaleZ = 0.1
                Return False
            End If
            Return True
        End Function

        Private Sub Shadow_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Each check builds a new shadow from the current DataContext.
            shadowModel = New ShadowEffect(DataContext)
            Me.ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub

        Private Sub Shadow_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Unchecking does nothing when this shadow is not in the viewport.
            If Me.ZAM3DViewport3D.Children.Contains(shadowModel) Then
                Me.ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub


        Public Sub AddReflection()
            ' Visibility-change events can arrive before Loaded, so both conditions are needed.
            If reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso is_Loaded Then
                Dim reflection As New ReflectionEffect()
                ' The reflection targets get clones of the source children's current values, so
                ' later changes to the sources show only after this runs again.
                OpacityRef.Children = OpacityModel.Children.CloneCurrentValue
                NoOpacityRef.Children = NoOpasity.Children.CloneCurrentValue
                Dim ViewModel = TryCast(Me.DataContext, Model3dViewModel)

                reflection.AddOpacityMask(Me.OpacityRef, ViewModel.ReflectionStrength, ViewModel.BackgroundColor)
                ' The second mask goes onto NoOpacityRef only when the strength is exactly zero.
                If (TryCast(Me.DataContext, Model3dViewModel)).ReflectionStrength = 0 Then
                    reflection.AddOpacityMask(Me.NoOpacityRef, ViewModel.ReflectionStrength, ViewModel.BackgroundColor)
                End If

            End If
        End Sub


        Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub

        Private Sub UserControl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
            ' Set before the call so AddReflection passes its load guard.
            is_Loaded = True
            AddReflection()
        End Sub

    End Class
End Namespace
