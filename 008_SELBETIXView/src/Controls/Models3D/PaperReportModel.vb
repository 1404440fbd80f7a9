' Code-behind for a 3D paper report view: the mouse wheel scales the model evenly on all three
' axes, a middle-button drag moves the camera, and a left-button drag rotates the model. A
' checkbox adds or removes a shadow effect, and a reflection is built by cloning model children
' into mirror groups whose opacity fades step by step. The mouse handlers set the view model's
' LivePreview to True while they change the scene and then restore the earlier value. The two drag
' handlers share the stored pointer position, and the reflection is built only after Loaded has
' run and while the reflection viewport is visible.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels

Namespace Controls.Models3D

Public Class PaperReportModel

    ''' <summary>
    ''' Last pointer position seen during a drag. It is updated only while a button is held, so the
    ''' first move of a new drag is compared against where the previous drag ended.
    ''' </summary>
    Private position As Point

    Public shadowModel As ShadowEffect
    Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs)
        ' Deltas outside ±200 are ignored, so a standard notch of 120 scales by one 0.2 step and
        ' larger jumps do nothing.
        If e.Delta < 200 AndAlso e.Delta > -200 Then
            Dim previousLivePreview = TryCast(Me.DataContext, Model3dViewModel).LivePreview
            TryCast(Me.DataContext, Model3dViewModel).LivePreview = True
            If e.Delta > 0 Then
                ScaleTransform.ScaleY += 0.2
                ScaleTransform.ScaleX += 0.2
                ScaleTransform.ScaleZ += 0.2
            Else
                ScaleTransform.ScaleY -= 0.2
                ScaleTransform.ScaleX -= 0.2
                ScaleTransform.ScaleZ -= 0.2
            End If
            ' Clamps the result into 0.1 to 2 after the step, so the scale never stays out of
            ' range.
            CheckScale()
            TryCast(Me.DataContext, Model3dViewModel).LivePreview = previousLivePreview
        End If
    End Sub
    Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)
        Dim previousLivePreview = TryCast(Me.DataContext, Model3dViewModel).LivePreview
        TryCast(Me.DataContext, Model3dViewModel).LivePreview = True
        If e.MiddleButton = Input.MouseButtonState.Pressed Then
            Dim new_position = Mouse.GetPosition(Me)

            ' The dominant direction of the move decides the axis. Horizontal motion moves the
            ' camera along X and vertical motion along Z, by a fixed 0.05 per event whatever the
            ' distance.
            If Math.Abs(new_position.X - position.X) > Math.Abs(new_position.Y - position.Y) Then
                If new_position.X > position.X Then
                    Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                Else
                    Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                End If
            Else
                If new_position.Y > position.Y Then
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                Else
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                End If
            End If

            position = new_position
        End If
        ' Rotation turns a fixed 1.5 degrees per event. For example, a move of (+5, +2) adds 1.5
        ' to rotX only.
        If e.LeftButton = Input.MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
            Dim new_position = Mouse.GetPosition(Me)
            If Math.Abs(new_position.X - position.X) > Math.Abs(new_position.Y - position.Y) Then
                If new_position.X > position.X Then
                    rotX.Angle += 1.5
                Else
                    rotX.Angle -= 1.5
                End If
            Else
                ' On an exact diagonal both rotZ and rotY change. For example, a move of (+3, +3)
                ' adds 1.5 to each.
                If Math.Abs(new_position.X - position.X) = Math.Abs(new_position.Y - position.Y) Then
                    If new_position.X > position.X Then
                        rotZ.Angle += 1.5
                    Else
                        rotZ.Angle -= 1.5
                    End If
                End If
                If new_position.Y > position.Y Then
                    rotY.Angle += 1.5
                Else
                    rotY.Angle -= 1.5
                End If
            End If
            position = new_position
        End If
        TryCast(Me.DataContext, Model3dViewModel).LivePreview = previousLivePreview
    End Sub
    ''' <summary>
    ''' Always returns Nothing, so it is called only for its effect on the scale.
    ''' </summary>
    Public Function CheckScale()
        ' Only ScaleY is tested, and all three axes are set together. Values above 2 snap back to
        ' 2.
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

    Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Each check creates a new effect and overwrites the field, so Unchecked can remove only
        ' the most recently added one.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If ZAM3DViewport3D.Children.Contains(shadowModel) Then
            ZAM3DViewport3D.Children.Remove(shadowModel)
        End If
    End Sub
    ''' <summary>
    ''' Set by Loaded so that a visibility change firing before load does not build the reflection.
    ''' </summary>
    Private is_Loaded As Boolean
    Public Sub AddReflection()

        If (reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso is_Loaded) Then
            Dim reflection As New ReflectionEffect()

            ' The children are cloned with their current values, so the mirror groups do not share
            ' the original models' objects.
            Me.FirstAction.Children = Me.FirstActionModel.Children.CloneCurrentValue()
            NoActionRef.Children = Me.NoActionModel.Children.CloneCurrentValue()

            ' The reflection strength sets how many torus children are mirrored. For example, a
            ' strength of 0.5 gives CInt(0.39 * 28) = 11, so the loop copies 12 children from the
            ' end of TorusGoup, and any strength below about 0.09 gives a negative count and
            ' copies none.
            Dim quant = CInt((0.89 - (1.0 - TryCast(Me.DataContext, Model3dViewModel).ReflectionStrength)) * 28)
            Dim i As Integer = 0
            TorusGoupRef.Children.Clear()
            While (i <= quant)
                Me.TorusGoupRef.Children.Add(Me.TorusGoup.Children(Me.TorusGoup.Children.Count() - 1 - i).CloneCurrentValue())
                i += 1
            End While
            i = 0
            While i < Me.TorusGoupRef.Children.Count()
                ' Opacity falls linearly with the index. With 12 copies, the first gets 0.85 and
                ' each later one gets about 0.083 less.
                reflection.AddOpacity(Me.TorusGoupRef.Children(i), 0.85 - (1.0 / Me.TorusGoupRef.Children.Count()) * i)
                i += 1
            End While
            With TryCast(Me.DataContext, Model3dViewModel)
                reflection.AddOpacityMask(Me.NoActionRef, .ReflectionStrength, .BackgroundColor)
                reflection.AddOpacityMask(Me.FirstAction, .ReflectionStrength, .BackgroundColor)
            End With


        End If
    End Sub
    Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        AddReflection()
    End Sub
    Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        is_Loaded = True
        AddReflection()
    End Sub

    Private Sub BendedCheckBox_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim p As UIElement = Me
        ' Climbs the visual parents until it reaches a PreviewWindow, which then swaps the paper
        ' report before this control hides itself.
        While Not TypeOf (p) Is PreviewWindow
            p = System.Windows.Media.VisualTreeHelper.GetParent(p)
        End While
        TryCast(p, PreviewWindow).ChangePaperReport(True)
        Me.Visibility = Windows.Visibility.Collapsed
    End Sub



End Class
End Namespace
