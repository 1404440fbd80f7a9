' Lets the user handle a 3D book model with the mouse and toggles its shadow and reflection. Mouse
' moves with the middle button move the camera, and moves with the left button turn three rotation
' transforms. The wheel scales the model, with limits. Each of these gestures turns LivePreview on
' for the view model while it runs and then puts back the value it had before. The Loaded and
' visibility handlers share the is_Loaded flag so that the reflection is built only once the
' control is loaded and the reflection viewport is visible.
#Region "Imports directives"

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.Configuration
Imports SELBETIX.Core.Model.Template

#End Region

Namespace Controls.Models3D
    Partial Public Class BookModel
        Inherits UserControl


#Region "Private Members"

        Private internalResources As ResourceDictionary
        ''' <summary>
        ''' Last mouse point that a drag has used. MouseMove updates it only while the middle or
        ''' left button is pressed, so the first move after a press is compared with where the
        ''' previous drag stopped.
        ''' </summary>
        Private position As Point
        Public shadowModel As ShadowEffect
        Private is_Loaded As Boolean

#End Region

#Region "Properties"

        ''' <summary>
        ''' Returns Nothing when DataContext is not a BookViewModel.
        ''' </summary>
        Public ReadOnly Property Model() As BookViewModel
            Get
                Return TryCast(DataContext, BookViewModel)
            End Get
        End Property

#End Region

#Region "Methods"

        Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim tempPoint As Point
            Dim tempPointMove As Point

            ' LivePreview is saved here and restored at the end of the method, so every change
            ' made in between happens with LivePreview set to True.
            Dim savedPreview = CType(Model, Model3dViewModel).LivePreview
            CType(Model, Model3dViewModel).LivePreview = True
            'Zoom
            If e.MiddleButton = MouseButtonState.Pressed Then

                tempPoint = Mouse.GetPosition(Me)

                ' The larger of the two screen deltas picks the axis. Only the direction counts,
                ' because every step is a fixed 0.05. For example, a move from (10,10) to (14,12)
                ' gives dx=4 and dy=2, so Camera X grows by 0.05.
                If (Math.Abs(tempPoint.X - position.X) > Math.Abs(tempPoint.Y - position.Y)) Then

                    If tempPoint.X > position.X Then
                        Camera.Position = New Point3D(Camera.Position.X + 0.05, _
                                                      Camera.Position.Y, _
                                                      Camera.Position.Z)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X - 0.05, _
                                                      Camera.Position.Y, _
                                                      Camera.Position.Z)

                    End If
                Else


                    If tempPoint.Y > position.Y Then
                        Camera.Position = New Point3D(Camera.Position.X, _
                                                      Camera.Position.Y, _
                                                      Camera.Position.Z + 0.05)

                    Else
                        Camera.Position = New Point3D(Camera.Position.X, _
                                                      Camera.Position.Y, _
                                                      Camera.Position.Z - 0.05)

                    End If
                End If
                ' Because position is updated here, when the left button is also pressed the
                ' rotation test below sees no movement and skips the rotation.
                position = tempPoint
            End If
            'rotate
            If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then

                tempPointMove = Mouse.GetPosition(Me)
                ' A horizontal move turns rotX and a vertical move turns rotY, each by a fixed 1.5
                ' degrees per event, whatever the distance moved.
                If (Math.Abs(tempPointMove.X - position.X) > Math.Abs(tempPointMove.Y - position.Y)) Then

                    If tempPointMove.X > position.X Then
                        rotX.Angle += 1.5


                    Else
                        rotX.Angle -= 1.5

                    End If
                Else
                    ' An exact diagonal also turns rotZ, and rotY still turns after it.
                    If Math.Abs(tempPointMove.X - position.X) = Math.Abs(tempPointMove.Y - position.Y) Then

                        If tempPointMove.X > position.X Then
                            rotZ.Angle += 1.5

                        Else
                            rotZ.Angle -= 1.5

                        End If

                    End If
                    If tempPointMove.Y > position.Y Then
                        rotY.Angle += 1.5

                    Else
                        rotY.Angle -= 1.5

                    End If
                End If


                position = tempPointMove
            End If


            CType(Model, Model3dViewModel).LivePreview = savedPreview
        End Sub
        Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)


            ' Only deltas strictly between -200 and 200 are handled, so a single standard 120
            ' notch scales the model and larger deltas are ignored.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                Dim savedPreview = CType(Model, Model3dViewModel).LivePreview
                CType(Model, Model3dViewModel).LivePreview = True
                If (e.Delta > 0) Then
                    ScaleTransform.ScaleY += 0.2
                    ScaleTransform.ScaleX += 0.2
                    ScaleTransform.ScaleZ += 0.2

                Else
                    ScaleTransform.ScaleY -= 0.2
                    ScaleTransform.ScaleX -= 0.2
                    ScaleTransform.ScaleZ -= 0.2

                End If
                ' The clamp result is not used here. It only brings the scale back into range.
                CheckScale()
                CType(Model, Model3dViewModel).LivePreview = savedPreview
            End If

        End Sub
        ''' <summary>
        ''' Only ScaleY is tested, but all three axes are set together, so they stay equal as long
        ''' as every change goes through the wheel handler. Returns False when it had to clamp the
        ''' value.
        ''' </summary>
        Public Function CheckScale() As Boolean

            If ScaleTransform.ScaleY > 2 Then

                ' Going past 2 resets to 2, so 2.0 + 0.2 = 2.2 becomes 2. Below 0.1, for
                ' example 0.2 - 0.2 = 0, it is held at 0.1.
                ScaleTransform.ScaleY = 2
                ScaleTransform.ScaleX = 2
                ScaleTransform.ScaleZ = 2
                Return False
            Else
                If ScaleTransform.ScaleY < 0.1 Then
                    ScaleTransform.ScaleY = 0.1
                    ScaleTransform.ScaleX = 0.1
                    ScaleTransform.ScaleZ = 0.1
                    Return False
                End If
            End If
            Return True
        End Function


        Private Sub ZAM3DViewport3D_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)


            If e.RightButton = MouseButtonState.Pressed Then
            End If
        End Sub
        Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)


            ' A new shadow is created from the current DataContext and inserted at index 1 of the
            ' viewport's children, so it sits behind any later children.
            shadowModel = New ShadowEffect(DataContext)
            ZAM3DViewport3D.Children.Insert(1, shadowModel)
        End Sub


        Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' Removes only the instance held in shadowModel. If that instance is not in the
            ' viewport, nothing happens.
            If ZAM3DViewport3D.Children.Contains(shadowModel) Then
                ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub

        '''<summary>
        '''Add OpacityMask in the model visible
        '''</summary>
        Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As Object, ByVal e As DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub

        Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' Set before AddReflection, which returns without doing anything until this flag is
            ' True.
            is_Loaded = True
            AddReflection()
        End Sub

        ''' <summary>
        ''' Runs from both Loaded and IsVisibleChanged, so the reflection is built when the second
        ''' of the two conditions becomes true, and again each time the viewport becomes visible.
        ''' </summary>
        Public Sub AddReflection()

            If reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded Then

                Dim reflection = New ReflectionEffect()

                ' The reflection groups get copies of the current model children, so the opacity
                ' masks added below change the copies and leave the originals as they were.
                NoOpacityPartRef.Children = NoOpacityPartModel.Children.CloneCurrentValue()
                OpeningPartRef.Children = OpeningPartModel.Children.CloneCurrentValue()
                NoOpeningPartRef.Children = NoOpeningPartModel.Children.CloneCurrentValue()

                Dim viewModel = TryCast(DataContext, Model3dViewModel)
                reflection.AddOpacityMask(OpeningPartRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
                reflection.AddOpacityMask(NoOpeningPartRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)

                ' The part without opacity gets a mask only when ReflectionStrength is exactly 0.
                ' Otherwise it keeps an unmasked copy.
                If TryCast(DataContext, Model3dViewModel).ReflectionStrength = 0 Then
                    reflection.AddOpacityMask(NoOpacityPartRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
                End If
            End If

        End Sub
#End Region

    End Class
End Namespace
