' Code-behind for a WPF control that shows a bent thin book in 3D and lets the user move, turn,
' zoom, shadow and reflect it. The mouse handlers share the last pointer point in position: a
' middle-button drag moves the camera, a left-button drag turns the rotations, and the wheel
' scales the model, which CheckScale then clamps. The reflection copies model geometry into mirror
' models only after Loaded has set is_Loaded and while the reflection viewport is visible.
' Unchecking the bend option hands control back to the enclosing PreviewWindow.
Imports System.ComponentModel
Imports System.Windows.Markup
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DrawToolsLib
Imports SELBETIX.Core.ViewModels

Namespace Controls.Models3D
Partial Public Class BendedThinBook

    Inherits UserControl
    ''' <summary>
    ''' Gives Nothing when DataContext is not a BendedThinBookViewModel, and the mouse handlers read
    ''' and write LivePreview through it.
    ''' </summary>
    Public ReadOnly Property Model As BendedThinBookViewModel
        Get
            Return TryCast(DataContext, BendedThinBookViewModel)
        End Get
    End Property
    ''' <summary>
    ''' Last pointer point seen during a drag; each move compares against it and then replaces it,
    ''' so one event steps by one fixed increment however far the pointer travelled.
    ''' </summary>
    Private position As Point
    Public shadowModel As ShadowEffect
    Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' LivePreview is forced on while the handler runs and is restored to its earlier value at
        ' the end.
        Dim liveRendering As Boolean = Model.LivePreview
        Model.LivePreview = True
        If e.MiddleButton = MouseButtonState.Pressed Then
            Dim xy As Point = Mouse.GetPosition(Me)
            ' The larger axis of movement wins: a move of (+5, +2) shifts camera X by +0.05 only,
            ' while (+2, +5) shifts camera Z by +0.05.
            If Math.Abs(xy.X - position.X) > Math.Abs(xy.Y - position.Y) Then
                If xy.X > position.X Then
                    camera.Position = New Point3D(camera.Position.X + 0.05, camera.Position.Y, camera.Position.Z)
                Else
                    camera.Position = New Point3D(camera.Position.X - 0.05, camera.Position.Y, camera.Position.Z)
                End If
            Else

                If xy.Y > position.Y Then
                    camera.Position = New Point3D(camera.Position.X, camera.Position.Y, camera.Position.Z + 0.05)
                Else
                    camera.Position = New Point3D(camera.Position.X, camera.Position.Y, camera.Position.Z - 0.05)
                End If
            End If
            position = xy
        End If
        ' If the middle button already updated position in this same event, the pointer no longer
        ' differs from it, so this branch is skipped.
        If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
            Dim xy As Point = Mouse.GetPosition(Me)
            ' A mainly horizontal move turns rotX by 1.5 per event, and a mainly vertical one
            ' turns rotY.
            If Math.Abs(xy.X - position.X) > Math.Abs(xy.Y - position.Y) Then
                If xy.X > position.X Then
                    rotX.Angle += 1.5
                Else
                    rotX.Angle -= 1.5
                End If
            Else
                ' An exact diagonal also turns rotZ and then still
                ' falls through to rotY.
                If Math.Abs(xy.X - position.X) = Math.Abs(xy.Y - position.Y) Then
                    If xy.X > position.X Then
                        rotZ.Angle += 1.5
                    Else
                        rotZ.Angle -= 1.5
                    End If
                End If
                If xy.Y > position.Y Then
                    rotY.Angle += 1.5
                Else
                    rotY.Angle -= 1.5
                End If
            End If
            position = xy
        End If
        Model.LivePreview = liveRendering
    End Sub

    Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        ' Wheel deltas of 200 or more in either direction are ignored, while a single notch of 120
        ' passes.
        If e.Delta < 200 AndAlso e.Delta > -200 Then
            Dim liveRendering As Boolean = Model.LivePreview
            Model.LivePreview = True
            ' A delta of zero falls to the shrinking branch.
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
            Model.LivePreview = liveRendering
        End If
    End Sub

    ''' <summary>
    ''' Keeps the scale between 0.1 and 2, judged by ScaleY alone. An overshoot above 2 snaps back
    ''' to 2, so 1.9 + 0.2 = 2.1 becomes 2. Below 0.1 it clamps to 0.1, so 0.1 - 0.2 becomes
    ''' 0.1.
    ''' </summary>
    Public Function CheckScale()
        ' Only ScaleY is tested, but all three axes are reset together, which keeps them equal
        ' because the wheel always changes them together.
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
        ' The function has no declared type and returns Nothing, which the wheel handler ignores.
        Return Nothing

    End Function

    Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Shadow.Checked
        ' Each check builds a new ShadowEffect from the current DataContext, and Unchecked removes
        ' only the instance held in shadowModel.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Shadow.Unchecked
        If ZAM3DViewport3D.Children.Contains(shadowModel) Then ZAM3DViewport3D.Children.Remove(shadowModel)
    End Sub

    ''' <summary>
    ''' Set by Loaded; AddReflection does nothing until then.
    ''' </summary>
    Private is_Loaded As Boolean

    Public Sub AddReflection()
        ' This runs from both the visibility change and Loaded, so whichever comes last with both
        ' conditions true performs the copy.
        If reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso Me.is_Loaded Then
            Dim refEffect As ReflectionEffect = New ReflectionEffect()
            ' The mirrors receive clones of the current bend and spine geometry, so later edits to
            ' the originals show only after AddReflection runs again; FrontRef is masked but not
            ' re-cloned.
            BendRef.Children = BendModel.Children.CloneCurrentValue()
            SpineRef.Children = Spine.Children.CloneCurrentValue()

            Dim viewModel = TryCast(Me.DataContext, Model3dViewModel)

            refEffect.AddOpacityMask(BendRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            refEffect.AddOpacityMask(FrontRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            refEffect.AddOpacityMask(SpineRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
        End If
    End Sub

    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs) Handles reflectionViewPort.IsVisibleChanged
        Me.AddReflection()
    End Sub

    Private Sub BendedCheckBox_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles BendedCheckBox.Unchecked
        Dim win As UIElement = Me
        ' Walks up the visual tree until it reaches the PreviewWindow ancestor.
        Do While (Not TypeOf win Is PreviewWindow)
            win = CType(VisualTreeHelper.GetParent(win), UIElement)
        Loop

        ' Switches the window away from this thin book view, then hides this control.
        TryCast(win, PreviewWindow).ChangeThinBook(False)
        Me.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.is_Loaded = True
        Me.AddReflection()

    End Sub
End Class
End Namespace
