' Code-behind for a WPF 3D book preview. Mouse drags over the trackball decorator either pan the
' camera (middle button) or turn the model through three axis rotations (left button), and the
' wheel scales the model uniformly within clamped bounds. Each of these interactions switches the
' view model's LivePreview on for its duration and then restores the earlier setting. A checkbox
' adds or removes a shadow in the viewport. Reflection copies of the model groups are rebuilt only
' after the control has loaded and while the reflection viewport is visible.
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports System.Windows.Input
Imports System.IO.IsolatedStorage
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Windows.Threading
Imports SELBETIX.Core
Imports SELBETIX.Core.ImageDesigner
Imports SELBETIX.Core.ViewModels

Namespace Controls.Models3D

    Public Class PaperBendedBook
        Inherits UserControl


        ''' <summary>
        ''' Last mouse point seen during a drag. Each move compares against it to pick a direction
        ''' and then overwrites it, so each event gives one fixed step whatever the distance moved.
        ''' </summary>
        Private position As Point
        Public shadowModel As ShadowEffect
        Dim is_Loaded As Boolean
        Public ReadOnly Property Model() As PaperBendedBookViewModel
            Get
                Return TryCast(Me.DataContext, PaperBendedBookViewModel)
            End Get
        End Property

        Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

            ' The prior LivePreview value is saved here and restored at the end, so a drag always
            ' runs with live preview on.
            Dim livePreview As Boolean = Model.LivePreview
            Model.LivePreview = True
            If e.MiddleButton = MouseButtonState.Pressed Then

                Dim currentPosition As Point = Mouse.GetPosition(Me)
                ' The dominant axis decides the pan: horizontal moves shift camera X by 0.05 and
                ' vertical moves shift camera Z. For example, going from (10,10) to (14,11) gives
                ' an X delta of 4 against a Y delta of 1, so camera X rises by 0.05.
                If Math.Abs(currentPosition.X - position.X) > Math.Abs(currentPosition.Y - position.Y) Then
                    If currentPosition.X > position.X Then

                        camera.Position = New Point3D(camera.Position.X + 0.05, camera.Position.Y, camera.Position.Z)
                    Else
                        camera.Position = New Point3D(camera.Position.X - 0.05, camera.Position.Y, camera.Position.Z)

                    End If
                Else
                    If currentPosition.Y > position.Y Then


                        camera.Position = New Point3D(camera.Position.X, camera.Position.Y, camera.Position.Z + 0.05)
                    Else

                        camera.Position = New Point3D(camera.Position.X, camera.Position.Y, camera.Position.Z - 0.05)
                    End If
                End If
                position = currentPosition

            End If
            ' Nothing happens if the pointer has not moved since the last recorded point.
            If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
                Dim currentPosition As Point = Mouse.GetPosition(Me)
                If Math.Abs(currentPosition.X - position.X) > Math.Abs(currentPosition.Y - position.Y) Then
                    If currentPosition.X > position.X Then

                        rotX.Angle = rotX.Angle + 1.5
                    Else
                        rotX.Angle = rotX.Angle - 1.5
                    End If
                Else
                    ' An exact diagonal falls into this Else branch, not the horizontal one. A
                    ' delta of (3,3), for example, turns rotZ by 1.5 degrees and also rotY by 1.5
                    ' degrees below.
                    If Math.Abs(currentPosition.X - position.X) = Math.Abs(currentPosition.Y - position.Y) Then
                        If currentPosition.X > position.X Then
                            rotZ.Angle = rotZ.Angle + 1.5
                        Else
                            rotZ.Angle = rotZ.Angle - 1.5
                        End If

                    End If
                    If currentPosition.Y > position.Y Then
                        rotY.Angle = rotY.Angle + 1.5
                    Else
                        rotY.Angle = rotY.Angle - 1.5
                    End If
                End If
                position = currentPosition
            End If
            Model.LivePreview = livePreview
        End Sub

        Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
            ' Only deltas strictly between -200 and 200 are handled, so a standard notch of 120
            ' passes. Each accepted notch changes all three scales by 0.2, and CheckScale then
            ' clamps the result.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                Dim livePreview As Boolean = Model.LivePreview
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
                CheckScale()
                Model.LivePreview = livePreview
            End If
        End Sub

        ''' <summary>
        ''' All three axes move together, so only ScaleY is tested. A step from 1.9 gives 2.1, which
        ''' snaps back to 2.0; the floor of 0.1 keeps the scale above zero.
        ''' </summary>
        Public Function CheckScale()

            If ScaleTransform.ScaleY > 2.0 Then

                ScaleTransform.ScaleY = 2.0
                ScaleTransform.ScaleX = 2.0
                ScaleTransform.ScaleZ = 2.0
            End If
            If ScaleTransform.ScaleY < 0.1 Then

                ScaleTransform.ScaleY = 0.1
                ScaleTransform.ScaleX = 0.1
                ScaleTransform.ScaleZ = 0.1
            End If
        End Function

#Region "Shadow"

        Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' A new shadow is built from the current DataContext on every check. The field keeps
            ' the latest one so that Unchecked removes that instance.
            shadowModel = New ShadowEffect(DataContext)
            Me.ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub

        Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)
            ' The guard means an uncheck with no prior check, or a repeated uncheck, leaves the
            ' children unchanged.
            If ZAM3DViewport3D.Children.Contains(shadowModel) Then
                Me.ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub
#End Region
#Region "reflection"
        Public Sub AddReflection()
            ' This runs from both the visibility handler and Loaded, and both conditions must
            ' hold. Whichever event comes last performs the copy.
            If reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded Then
                Dim reflection As New ReflectionEffect()
                ' The reflection groups get snapshots of the current values. Later changes to the
                ' originals appear only when this method runs again.
                NoActionRef.Children = NoActionModel.Children.CloneCurrentValue
                FirstActionRef.Children.Clear()
                BackRef.Children = BackModel.Children.CloneCurrentValue
                ' FirstActionRef is refilled with clones of the first three children of
                ' FirstActionModel, in order, so that group must hold at least three children.
                FirstActionRef.Children.Add(FirstActionModel.Children(0).CloneCurrentValue)
                reflection.WithBackMaterial = True
                reflection.WithGradient = False
                FirstActionRef.Children.Add(FirstActionModel.Children(1).CloneCurrentValue)
                FirstActionRef.Children.Add(FirstActionModel.Children(2).CloneCurrentValue)
                SpineRef.Children = Spine.Children.CloneCurrentValue
            End If

        End Sub

        Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub
#End Region

        Private Sub BendedCheckBox_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)

            Dim frm As UIElement = Me
            ' This walks up the visual parents until it reaches a PreviewWindow, which assumes the
            ' control is hosted inside one.
            While TypeOf frm IsNot PreviewWindow
                frm = CType(VisualTreeHelper.GetParent(frm), UIElement)
            End While
            TryCast(frm, PreviewWindow).ChangePaperBook(False)
            Me.Visibility = System.Windows.Visibility.Collapsed
        End Sub

        Private Sub UserControl_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
            ' The flag is set before AddReflection is called so that the first reflection build
            ' can pass its loaded check.
            is_Loaded = True
            AddReflection()

        End Sub
    End Class
End Namespace
