' Code-behind for a 3D report view. Mouse drags pan the camera or rotate the model, and the wheel
' scales it. Check boxes add or remove a shadow and hide the view, and a reflection copy of the
' scene is rebuilt from the data context. Each mouse handler compares the pointer with the stored
' position to choose one fixed step per event, and sets LivePreview to True around its changes
' before restoring the earlier value. AddReflection only builds the reflection once the control
' has loaded and the reflection viewport is visible, so both the Loaded and visibility handlers
' call it.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Namespace Controls.Models3D
    Public Class PaperBendedReport

        ''' <summary>
        ''' Returns Nothing when the DataContext is not a PaperBendedReportViewModel, so the mouse
        ''' handlers that read LivePreview through it would fail on another data context.
        ''' </summary>
        Public ReadOnly Property Model As Core.ViewModels.PaperBendedReportViewModel
            Get
                Return TryCast(DataContext, Core.ViewModels.PaperBendedReportViewModel)
            End Get
        End Property

        ''' <summary>
        ''' Last pointer point relative to this control. Each drag event compares against it to
        ''' choose a direction, and it is only updated while the middle or left button is held.
        ''' </summary>
        Private position As Point
        ''' <summary>
        ''' The shadow added by the most recent Checked event; Unchecked removes only this instance.
        ''' </summary>
        Public shadowModel As ShadowEffect

#Region "Mouse Input"

        Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

            Dim old_m3dvm_LivePreview As Boolean = Me.Model.LivePreview
            Me.Model.LivePreview = True

            ' Panning moves the camera a fixed 0.05 per event, however far the pointer moved. It
            ' moves along X for mostly horizontal movement and along Z otherwise, so a move from
            ' (10,10) to (20,14) adds 0.05 to X.
            If e.MiddleButton = MouseButtonState.Pressed Then
                Dim dposition As Point = Mouse.GetPosition(Me)
                If Math.Abs(dposition.X - position.X) > Math.Abs(dposition.Y - position.Y) Then
                    If dposition.X > position.X Then
                        camera.Position = New Media3D.Point3D(camera.Position.X + 5 / 100, camera.Position.Y, camera.Position.Z)
                    Else
                        camera.Position = New Media3D.Point3D(camera.Position.X - 5 / 100, camera.Position.Y, camera.Position.Z)
                    End If
                Else
                    If dposition.Y > position.Y Then
                        camera.Position = New Media3D.Point3D(camera.Position.X, camera.Position.Y, camera.Position.Z + 5 / 100)
                    Else
                        camera.Position = New Media3D.Point3D(camera.Position.X, camera.Position.Y, camera.Position.Z - 5 / 100)
                    End If
                End If
                position = dposition
            End If

            If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
                Dim dposition As Point = Mouse.GetPosition(Me)
                ' Mostly horizontal drags turn rotX by 1.5, and other drags turn rotY by 1.5. An
                ' exactly diagonal move such as (0,0) to (4,4) also turns rotZ by 1.5 in the X
                ' direction.
                If Math.Abs(dposition.X - position.X) > Math.Abs(dposition.Y - position.Y) Then
                    If dposition.X > position.X Then
                        rotX.Angle += 3 / 2
                    Else
                        rotX.Angle -= 3 / 2
                    End If
                Else
                    If Math.Abs(dposition.X - position.X) = Math.Abs(dposition.Y - position.Y) Then
                        If dposition.X > position.X Then
                            rotZ.Angle += 3 / 2
                        Else
                            rotZ.Angle -= 3 / 2
                        End If

                    End If
                    If dposition.Y > position.Y Then
                        rotY.Angle += 3 / 2
                    Else
                        rotY.Angle -= 3 / 2
                    End If
                End If
                ' With both buttons held, position was already updated above, so this block is
                ' skipped when it would see zero movement.
                position = dposition
            End If

            Me.Model.LivePreview = old_m3dvm_LivePreview

        End Sub

        Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
            ' A single standard wheel notch of 120 passes this check, while larger accumulated
            ' deltas are ignored entirely.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                Dim old_m3dvm_LivePreview As Boolean = Me.Model.LivePreview
                Me.Model.LivePreview = True
                If e.Delta > 0 Then
                    ScaleTransform.ScaleY += 0.2
                    ScaleTransform.ScaleX += 0.2
                    ScaleTransform.ScaleZ += 0.2
                Else
                    ScaleTransform.ScaleY -= 0.2
                    ScaleTransform.ScaleX -= 0.2
                    ScaleTransform.ScaleZ -= 0.2
                End If
                ' Clamping also covers the lower bound: 0.1 minus 0.2 gives -0.1, which becomes
                ' 0.1.
                CheckScale()
                Me.Model.LivePreview = old_m3dvm_LivePreview
            End If
        End Sub

        ''' <summary>
        ''' Only ScaleY is checked, which relies on all three axes always changing together. Going
        ''' above 2 snaps back to 2, for example 1.9 + 0.2 gives 2.1, which becomes 2.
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
#End Region
#Region "Shadow"
        Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)
            ' Each check builds a new ShadowEffect from the current data context and adds it to
            ' the viewport.
            shadowModel = New ShadowEffect(DataContext)
            ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub
        Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
            If ZAM3DViewport3D.Children.Contains(shadowModel) Then
                ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub
        
#End Region

        Public Sub AddReflection()
            ' Both conditions are needed because this is called from Loaded and from the
            ' visibility handler, and whichever fires second does the work.
            If reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso is_Loaded Then
                Dim effect As New ReflectionEffect()

                FirstActionRef.Children = FirstActionModel.Children.CloneCurrentValue()
                NoActionRef.Children = NoActionModel.Children.CloneCurrentValue()
                NoOpacityRef.Children = NoOpacityRef.Children.CloneCurrentValue()
                BackRef.Children = BackModel.Children.CloneCurrentValue()

                Dim m3dvm As Core.ViewModels.Model3dViewModel = TryCast(Me.DataContext, Core.ViewModels.Model3dViewModel)
                effect.WithBackMaterial = False

                Dim i As Integer

                ' Count is (ReflectionStrength − 0.11) × 28 rounded. Strength 0.5 gives 10.92,
                ' rounded to 11, so 12 torus copies are taken backward from the end of TorusGoup.
                ' A strength below about 0.11 makes Count negative and the loop adds nothing.
                ' TorusGoup must hold at least Count + 1 children.
                Dim Count As Integer = CInt((0.89 - (1.0 - TryCast(Me.DataContext, Core.ViewModels.Model3dViewModel).ReflectionStrength)) * 28)
                TorusGoupRef.Children.Clear()
                For i = 0 To Count
                    TorusGoupRef.Children.Add(TorusGoup.Children(TorusGoup.Children.Count - 1 - i).CloneCurrentValue)
                Next

                For i = 0 To TorusGoupRef.Children.Count - 1
                    ' Opacity falls linearly from 0.85 by 1/n per copy; with 12 copies it drops
                    ' about 0.083 each time.
                    effect.AddOpacity(TorusGoupRef.Children(i), 0.85 - 1.0 / TorusGoupRef.Children.Count * i)
                Next
                ' The opacity mask is only applied when the strength is exactly zero.
                If (TryCast(Me.DataContext, Core.ViewModels.Model3dViewModel).ReflectionStrength = 0.0) Then
                    effect.AddOpacityMask(NoOpacityRef, m3dvm.ReflectionStrength, m3dvm.BackgroundColor)
                End If

            End If
        End Sub

        Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As System.Windows.DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub
        Private Sub BendedCheckBox_Unchecked(sender As Object, e As RoutedEventArgs)
            Dim element As UIElement = Me

            ' This control must sit inside a PreviewWindow in the visual tree, since walking up
            ' past the root would pass Nothing to GetParent.
            While Not TypeOf element Is PreviewWindow

                element = CType(VisualTreeHelper.GetParent(element), UIElement)
            End While

            TryCast(element, PreviewWindow).ChangePaperReport(False)
            ' Hidden keeps the control's layout space, unlike Collapsed.
            Visibility = Windows.Visibility.Hidden
        End Sub

        ''' <summary>
        ''' Set once in Loaded and never cleared; it gates AddReflection.
        ''' </summary>
        Dim is_Loaded As Boolean

        Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
            is_Loaded = True
            AddReflection()
        End Sub
    End Class
End Namespace
