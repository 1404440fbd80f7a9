' Drives mouse interaction and optional effects for a 3D CD cover viewer: the wheel scales the
' model, a middle-button drag moves the camera, and a left-button drag rotates the model. Each
' mouse handler forces the view model's LivePreview to True while it changes the scene, then
' restores the earlier value. A shadow toggle adds a ShadowEffect to the viewport or removes it.
' Reflections copy the children of the box, second-action and disc models into their reflection
' groups and mask them, but only after Loaded has run and while the reflection viewport is
' visible.
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Media3D
Imports System.Windows.Automation.Peers

Imports System.Windows.Media

Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.Helper

Namespace Controls.Models3D

    Public Class CDCoverModel


        ''' <summary>
        ''' Last mouse position, shared by both drag branches. It is updated only while a button is
        ''' held, so the first move of a drag is measured from where the previous drag ended.
        ''' </summary>
        Private position As Point
        ''' <summary>
        ''' Holds the shadow that was added last, so Unchecked removes that same instance. Each
        ''' Checked event builds a new one.
        ''' </summary>
        Public shadowModel As ShadowEffect
        ''' <summary>
        ''' Set only in UserControl_Loaded. Until then, AddReflection does nothing even when
        ''' visibility changes.
        ''' </summary>
        Private is_Loaded As Boolean


        Public ReadOnly Property Model() As CDCoverViewModel
            Get
                Return TryCast(DataContext, CDCoverViewModel)
            End Get
        End Property

        Private Sub TrackballDecorator_MouseWheel(sender As Object, e As MouseWheelEventArgs)
            ' Only deltas strictly between -200 and 200 act, and each accepted event steps the
            ' scale by 0.2 regardless of its size. A delta of 0 falls into the shrinking branch.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                Dim livepreview As Boolean = Model.LivePreview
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
                ' Clamps the scale to the range 0.1 to 2 after the step.
                CheckScale()
                Model.LivePreview = livepreview
            End If

        End Sub

        Private Sub TrackballDecorator_MouseMove(sender As Object, e As MouseEventArgs)
            Dim livepreview As Boolean = Model.LivePreview
            Model.LivePreview = True
            If e.MiddleButton = MouseButtonState.Pressed Then
                Dim actualPosition As Point
                actualPosition = e.GetPosition(Me)
                ' The dominant axis decides the move: horizontal shifts the camera along X, and
                ' vertical or tied movement shifts it along Z. For example, moving from (10,10) to
                ' (13,11) gives 3 > 1, so X grows by 0.05.
                If Math.Abs(actualPosition.X - position.X) > Math.Abs(actualPosition.Y - position.Y) Then
                    If actualPosition.X > position.X Then
                        Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                    End If
                ElseIf actualPosition.Y > position.Y Then
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                Else : Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                End If
                position = actualPosition
            End If

            ' The inequality skips events with no movement. If the middle button is also pressed,
            ' position was just updated above, so this branch does not rotate.
            If e.LeftButton = MouseButtonState.Pressed AndAlso e.GetPosition(Me) <> position Then
                Dim actualPosition As Point
                actualPosition = e.GetPosition(Me)
                ' Horizontal-dominant movement turns rotX. Otherwise rotY turns, and a tie also
                ' turns rotZ. For example, moving from (0,0) to (2,2) adds 1.5 to both rotZ and
                ' rotY.
                If Math.Abs(actualPosition.X - position.X) > Math.Abs(actualPosition.Y - position.Y) Then
                    If actualPosition.X > position.X Then
                        rotX.Angle += 1.5
                    Else
                        rotX.Angle -= 1.5
                    End If
                Else
                    ' Equal movement on both axes also rolls around Z.
                    If Math.Abs(actualPosition.X - position.X) = Math.Abs(actualPosition.Y - position.Y) Then
                        If actualPosition.X > position.X Then
                            rotZ.Angle += 1.5
                        Else
                            rotZ.Angle -= 1.5
                        End If
                    End If
                    If actualPosition.Y > position.Y Then
                        rotY.Angle += 1.5
                    Else
                        rotY.Angle -= 1.5
                    End If
                End If
                'set the last mouse position to the current one
                position = actualPosition
            End If
            Model.LivePreview = livepreview
        End Sub

        ''' <summary>
        ''' Tests ScaleY only and sets all three axes alike: from 1.05, five wheel-ups reach 2.05,
        ''' which snaps back to 2.
        ''' </summary>
        Public Function CheckScale()
            If ScaleTransform.ScaleY > 2 Then
                ScaleTransform.ScaleY = 2
                ScaleTransform.ScaleX = 2
                ScaleTransform.ScaleZ = 2
            End If
            ' For example, from 0.25 one wheel-down gives 0.05, which snaps to 0.1.
            If ScaleTransform.ScaleY < 0.1 Then
                ScaleTransform.ScaleY = 0.1
                ScaleTransform.ScaleX = 0.1
                ScaleTransform.ScaleZ = 0.1
            End If
            Return Nothing
        End Function

        Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)
            shadowModel = New ShadowEffect(DataContext)
            ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub

        Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
            ' Skips removal when no shadow from a Checked event is in the viewport.
            If ZAM3DViewport3D.Children.Contains(shadowModel) Then
                ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub
        Public Sub AddReflection()
            If reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded Then
                Dim reflection As New ReflectionEffect
                ' Reflection groups receive a copy of each source collection's current value
                ' rather than the same collection.
                Me.CDBoxRef.Children = Me.CDBoxModel.Children.CloneCurrentValue
                Me.SecondActionRef.Children = Me.SecondActionModel.Children.CloneCurrentValue
                Me.CDdiscRef.Children = Me.CDdisc.Children.CloneCurrentValue
                Dim refStrength As Double
                ' The disc is masked at ReflectionStrength plus 0.05, while the box and second
                ' action use the bare strength. A strength of 0.3 gives 0.35 for the disc and 0.3
                ' for the others. A strength of 0 or less makes the disc mask 0.0.
                refStrength = TryCast(DataContext, Model3dViewModel).ReflectionStrength + 0.05
                Dim vm = TryCast(DataContext, Model3dViewModel)
                If refStrength <= 0.05 Then
                    reflection.AddOpacityMask(CDdiscRef, 0.0, vm.BackgroundColor)
                Else
                    reflection.AddOpacityMask(CDdiscRef, refStrength, vm.BackgroundColor)
                End If
                reflection.AddOpacityMask(CDBoxRef, vm.ReflectionStrength, vm.BackgroundColor)
                reflection.AddOpacityMask(SecondActionRef, vm.ReflectionStrength, vm.BackgroundColor)
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the reflection whenever the reflection viewport's visibility changes.
        ''' </summary>
        Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub

        Private Sub UserControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
            ' The flag must be set before AddReflection, which checks it.
            is_Loaded = True
            AddReflection()
        End Sub
    End Class
End Namespace
