' Hosts an interactive 3D report view where the mouse wheel zooms, a middle-button drag moves the
' camera and a left-button drag rotates the scene, while checkboxes add a shadow and a separate
' viewport shows a reflection. Each mouse handler saves Model.LivePreview, forces it True while it
' changes the transforms, then restores the saved value. The reflection is rebuilt by cloning the
' scene's model groups whenever the reflection viewport's visibility changes or the control loads.
' Rebuilding waits for Loaded, which sets the is_Loaded flag.
Option Strict Off
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels


Namespace Controls.Models3D
Partial Public Class ReportModel
    Inherits UserControl

    ''' <summary>
    ''' Last cursor point seen during a drag, shared by the middle and left drag branches. It starts
    ''' at (0,0), so the first drag step is measured from the origin.
    ''' </summary>
    Private position As New Point()


    Public shadowModel As ShadowEffect

    ''' <summary>
    ''' Is Nothing when DataContext is not a ReportViewModel, and the mouse handlers read it without
    ''' a check.
    ''' </summary>
    Public ReadOnly Property Model() As ReportViewModel
        Get
            Return TryCast(Me.DataContext, ReportViewModel)
        End Get
    End Property


    Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        ' Only deltas strictly between -200 and 200 act, and each one moves the scale by a fixed
        ' 0.2 whatever its size: a delta of 120 raises all three axes by 0.2, and a delta of 240
        ' does nothing.
        If e.Delta < 200 AndAlso e.Delta > -200 Then
            Dim mLiveParam As Boolean = Model.LivePreview
            Model.LivePreview = True
            If e.Delta > 0 Then
                ScaleTransform.ScaleY = ScaleTransform.ScaleY + 0.2
                ScaleTransform.ScaleX = ScaleTransform.ScaleX + 0.2
                ScaleTransform.ScaleZ = ScaleTransform.ScaleZ + 0.2
            Else
                ScaleTransform.ScaleY = ScaleTransform.ScaleY - 0.2
                ScaleTransform.ScaleX = ScaleTransform.ScaleX - 0.2
                ScaleTransform.ScaleZ = ScaleTransform.ScaleZ - 0.2
            End If
            CheckScale()
            Model.LivePreview = mLiveParam
        End If
    End Sub

    Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim mLiveParam As Boolean = Model.LivePreview
        Model.LivePreview = True
        If e.MiddleButton = MouseButtonState.Pressed Then
            Dim pos As Point = Mouse.GetPosition(Me)
            ' The axis with the larger movement decides the direction: from (10,10) to (14,11),
            ' |4| > |1|, so the camera moves +0.05 along X. Vertical moves shift it along Z.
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

            position = pos
        End If

        ' If the middle button is also held, position has just been set to the cursor, so this
        ' rotation branch is skipped.
        If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
            Dim pos As Point = Mouse.GetPosition(Me)
            ' Each event turns the angle by a fixed 1.5, however far the cursor moved.
            If Math.Abs(pos.X - position.X) > Math.Abs(pos.Y - position.Y) Then
                If pos.X > position.X Then
                    rotX.Angle += 1.5
                Else
                    rotX.Angle -= 1.5
                End If
            Else
                ' An exact tie also turns rotZ before rotY turns.
                If Math.Abs(pos.X - position.X) = Math.Abs(pos.Y - position.Y) Then
                    If pos.X > position.X Then
                        rotZ.Angle += 1.5
                    Else
                        rotZ.Angle -= 1.5
                    End If
                End If

                ' From (10,10) to (13,13) the tie turns rotZ by +1.5, and then rotY also turns by
                ' +1.5.
                If pos.Y > position.Y Then
                    rotY.Angle += 1.5
                Else
                    rotY.Angle -= 1.5
                End If
            End If

            position = pos
        End If
        Model.LivePreview = mLiveParam
    End Sub

    ''' <summary>
    ''' ScaleY alone is tested and all three axes are reset. From 0.9, the sixth step up gives 2.1
    ''' and snaps back to 2.
    ''' </summary>
    Public Function CheckScale()
        If ScaleTransform.ScaleY > 2 Then
            ScaleTransform.ScaleY = 2
            ScaleTransform.ScaleX = 2
            ScaleTransform.ScaleZ = 2
        End If
        ' A ScaleY of 0.25 stepped down once gives 0.05, which snaps up to 0.1 on all three axes.
        If ScaleTransform.ScaleY < 0.1 Then
            ScaleTransform.ScaleY = 0.1
            ScaleTransform.ScaleX = 0.1
            ScaleTransform.ScaleZ = 0.1
        End If
        Return Nothing
    End Function


    Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Every check creates a new effect and overwrites the field, so Unchecked can remove only
        ' the most recent one.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As RoutedEventArgs)

        ' The Contains test makes unchecking harmless when shadowModel is Nothing or has already
        ' been removed.
        If ZAM3DViewport3D.Children.Contains(shadowModel) Then ZAM3DViewport3D.Children.Remove(shadowModel)

    End Sub

    Public Sub AddReflection()

        ' IsVisibleChanged can fire before Loaded, so the is_Loaded test holds the rebuild until
        ' the control has loaded.
        If reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded Then

            Dim myReflectionEffect As New ReflectionEffect

            FirftActionRef.Children = FirftActionModel.Children.CloneCurrentValue()
            NoActionRef.Children = NoActionModel.Children.CloneCurrentValue()

            NoOpacityRef.Children = NoOpacityModel.Children.CloneCurrentValue()

            ' This equals (ReflectionStrength - 0.11) * 28, rounded to an Integer. At 0.5 it gives
            ' 10.92, which rounds to 11, so the loop copies 12 tori. At 0 it gives -3, so the loop
            ' copies none.
            Dim maxTorus As Integer = (0.89 - (1 - TryCast(DataContext, Model3dViewModel).ReflectionStrength)) * 28

            Dim iterator As Integer = 0

            TorsRef.Children.Clear()

            For iterator = 0 To maxTorus
                ' Tori are taken from the end of TorusGroup, working backward.
                TorsRef.Children.Add(TorusGroup.Children.Item(TorusGroup.Children.Count - 1 - iterator).CloneCurrentValue())
            Next


            For iterator = 0 To TorsRef.Children.Count - 1

                ' Opacity falls by a linear step: with 12 copies the first gets 0.85 and each
                ' later one 1/12 less.
                myReflectionEffect.AddOpacity(TorsRef.Children(iterator), 0.85 - 1 / TorsRef.Children.Count * iterator)

            Next

            Dim viewModel As Model3dViewModel = TryCast(DataContext, Model3dViewModel)

            myReflectionEffect.AddOpacityMask(NoActionRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            myReflectionEffect.AddOpacityMask(FirftActionRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)

            ' NoOpacityRef receives a mask only when ReflectionStrength is exactly 0.
            If TryCast(DataContext, Model3dViewModel).ReflectionStrength = 0 Then myReflectionEffect.AddOpacityMask(NoOpacityRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
        End If
    End Sub


    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        AddReflection()
    End Sub


    Private is_Loaded As Boolean
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' The flag must be set before AddReflection runs, or its guard would skip the first
        ' rebuild.
        is_Loaded = True
        AddReflection()
    End Sub
End Class
End Namespace
