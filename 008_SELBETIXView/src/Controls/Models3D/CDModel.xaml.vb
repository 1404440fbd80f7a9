Imports System.Windows
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels

Namespace Controls.Models3D
Partial Public Class CDModel

    Private position As Point
    Public shadowModel As ShadowEffect
    Private is_Loaded As Boolean

    ''' <summary>
    ''' Gets the ViewModel.
    ''' </summary>
    ''' <value>The ViewModel.</value>
    Public ReadOnly Property Model() As CDViewModel
        Get
            ' This returns Nothing unless DataContext is a CDViewModel, yet the mouse handlers use
            ' it without a check.
            Return TryCast(Me.DataContext, CDViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Handles the MouseMove event of the TrackballDecorator control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Input.MouseEventArgs" /> instance containing the event data.</param>
    Private Sub TrackballDecorator_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Dim live As Boolean

        ' LivePreview is forced on while the drag changes the view, then restored to its earlier
        ' value at the end.
        live = Model.LivePreview
        Model.LivePreview = True
        If e.MiddleButton = Input.MouseButtonState.Pressed Then
            Dim actPos As Point = Input.Mouse.GetPosition(Me)

            ' The larger of the two deltas picks the axis. Horizontal drags move the camera along
            ' X, vertical drags along Z, 0.05 per event.
            If Math.Abs(actPos.X - position.X) > Math.Abs(actPos.Y - position.Y) Then
                If actPos.X > position.X Then
                    Me.Camera.Position = New Point3D(Me.Camera.Position.X + 0.05, Me.Camera.Position.Y, Me.Camera.Position.Z)
                Else
                    Me.Camera.Position = New Point3D(Me.Camera.Position.X - 0.05, Me.Camera.Position.Y, Me.Camera.Position.Z)
                End If
            Else
                If actPos.Y > position.Y Then
                    Me.Camera.Position = New Point3D(Me.Camera.Position.X, Me.Camera.Position.Y, Me.Camera.Position.Z + 0.05)
                Else
                    Me.Camera.Position = New Point3D(Me.Camera.Position.X, Me.Camera.Position.Y, Me.Camera.Position.Z - 0.05)
                End If
            End If
            ' The position is updated only while a button is held, so the first event of a drag
            ' compares against the point where the last drag ended.
            position = actPos
        End If
        If e.LeftButton = Input.MouseButtonState.Pressed AndAlso Input.Mouse.GetPosition(Me) <> position Then
            Dim actPos As Point = Input.Mouse.GetPosition(Me)

            ' Each event turns the model 1.5 degrees, whatever the drag distance.
            If Math.Abs(actPos.X - position.X) > Math.Abs(actPos.Y - position.Y) Then
                If actPos.X > position.X Then
                    Me.rotX.Angle += 1.5
                Else
                    Me.rotX.Angle -= 1.5
                End If
            Else
                ' An exact diagonal also turns rotZ, then still falls through to turn rotY.
                If Math.Abs(actPos.X - position.X) = Math.Abs(actPos.Y - position.Y) Then
                    If actPos.X > position.X Then
                        Me.rotZ.Angle += 1.5
                    Else
                        Me.rotZ.Angle -= 1.5
                    End If
                End If
                If actPos.Y > position.Y Then
                    Me.rotY.Angle += 1.5
                Else
                    Me.rotY.Angle -= 1.5
                End If
            End If
            position = actPos
        End If
        Model.LivePreview = live
    End Sub

    ''' <summary>
    ''' Handles the MouseWheel event of the TrackballDecorator control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Input.MouseWheelEventArgs" /> instance containing the event data.</param>
    Private Sub TrackballDecorator_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
        ' Wheel deltas of 200 or more either way are ignored. Each accepted event steps the scale
        ' by a fixed 0.2, whatever its size.
        If e.Delta >= 200 OrElse e.Delta <= -200 Then
            Return
        End If
        Dim live As Boolean

        live = Model.LivePreview
        Model.LivePreview = True
        If e.Delta > 0 Then
            Me.ScaleTransform.ScaleY += 0.2
            Me.ScaleTransform.ScaleX += 0.2
            Me.ScaleTransform.ScaleZ += 0.2
        Else
            Me.ScaleTransform.ScaleY -= 0.2
            Me.ScaleTransform.ScaleX -= 0.2
            Me.ScaleTransform.ScaleZ -= 0.2
        End If

        ' This clamps the zoom. For example, 1.9 + 0.2 = 2.1 is reset to 2.0, and 0.1 - 0.2 is
        ' raised to 0.1.
        CheckScale()
        Model.LivePreview = live
    End Sub

    ''' <summary>
    ''' Checks the scale.
    ''' </summary>
    ''' <returns><c>true</c> if and only if the scale is between the specified values.</returns>
    Public Function CheckScale() As Boolean
        ' Only ScaleY is tested, so all three axes must stay equal for this check to hold.
        If Me.ScaleTransform.ScaleY > 2.0 Then
            Me.ScaleTransform.ScaleY = 2.0
            Me.ScaleTransform.ScaleX = 2.0
            Me.ScaleTransform.ScaleZ = 2.0
            Return False
        ElseIf Me.ScaleTransform.ScaleY < 0.1 Then
            Me.ScaleTransform.ScaleY = 0.1
            Me.ScaleTransform.ScaleX = 0.1
            Me.ScaleTransform.ScaleZ = 0.1
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles the MouseMove event of the ZAM3DViewport3D control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Input.MouseEventArgs" /> instance containing the event data.</param>
    Private Sub ZAM3DViewport3D_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        If e.RightButton = Input.MouseButtonState.Pressed Then
        End If

    End Sub

    ''' <summary>
    ''' Handles the Checked event of the Shadow control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.RoutedEventArgs" /> instance containing the event data.</param>
    Private Sub Shadow_Checked(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Each check creates and adds a new shadow, and shadowModel tracks only the latest one.
        Me.shadowModel = New ShadowEffect(DataContext)
        Me.ZAM3DViewport3D.Children.Add(Me.shadowModel)
    End Sub

    ''' <summary>
    ''' Handles the Unchecked event of the Shadow control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.RoutedEventArgs" /> instance containing the event data.</param>
    Private Sub Shadow_Unchecked(sender As Object, e As System.Windows.RoutedEventArgs)
        ' The guard keeps Unchecked harmless when no shadow was ever added.
        If Me.ZAM3DViewport3D.Children.Contains(Me.shadowModel) Then
            Me.ZAM3DViewport3D.Children.Remove(Me.shadowModel)
        End If
    End Sub

    ''' <summary>
    ''' Adds the reflection.
    ''' </summary>
    Public Sub AddReflection()
        ' Both Loaded and IsVisibleChanged call this, so the reflection is built by whichever
        ' comes last.
        If Me.reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso Me.is_Loaded Then

            Dim reflection As New ReflectionEffect()
            ' CloneCurrentValue takes a copy, so later changes to CDModel's children show only
            ' after AddReflection runs again.
            Me.CDRef.Children = Me.CDModel.Children.CloneCurrentValue()
            ' DataContext must be a Model3dViewModel here, or the next line fails on Nothing.
            Dim viewModel As Model3dViewModel = TryCast(Me.DataContext, Model3dViewModel)
            reflection.AddOpacityMask(Me.CDRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
        End If
    End Sub

    ''' <summary>
    ''' Handles the IsVisibleChanged event of the ReflectionViewPort control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.DependencyPropertyChangedEventArgs" /> instance containing the event data.</param>
    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
        Me.AddReflection()
    End Sub

    ''' <summary>
    ''' Handles the Loaded event of the UserControl control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.RoutedEventArgs" /> instance containing the event data.</param>
    Private Sub UserControl_Loaded(sender As Object, e As System.Windows.RoutedEventArgs)
        Me.is_Loaded = True
        Me.AddReflection()
    End Sub

End Class
End Namespace
