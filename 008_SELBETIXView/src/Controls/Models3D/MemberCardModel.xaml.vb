' Code-behind for a 3D member card view that lets the mouse pan, rotate and zoom the model, and
' toggles shadow and reflection effects. Mouse handlers share the last pointer position and
' briefly force the view model's LivePreview on while they change the camera, rotations or scale,
' then restore it. The wheel handler clamps zoom through CheckScale. The reflection is rebuilt
' only after Loaded has set is_Loaded and while the reflection viewport is visible.
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Media3D
Imports System.Windows.Media
Imports System.Windows.Input
Imports SELBETIX.Core.ModelContainer
Imports SELBETIX.Core.ViewModels
Imports System.ComponentModel


Namespace Controls.Models3D
Partial Public Class MemberCardModel
#Region "Constructor, Loaded and Model"

    ''' <summary>
    ''' Returns Nothing when the DataContext is not a MemberCardViewModel.
    ''' </summary>
    Public ReadOnly Property Model As MemberCardViewModel
        Get
            Return TryCast(Me.DataContext, MemberCardViewModel)
        End Get
    End Property


#End Region

#Region "MouseMove, MouseWheel handler"
    ''' <summary>
    ''' Last pointer position, updated only while a button is held, so each drag step is measured
    ''' from the previous step.
    ''' </summary>
    Private position As Point

    Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        ' LivePreview is saved, forced True for the changes below and restored at the end.
        Dim livePreviewSave As Boolean = CType(Model, Model3dViewModel).LivePreview
        CType(Model, Model3dViewModel).LivePreview = True

        ' The middle button pans the camera by 0.05 along the dominant drag axis: horizontal moves
        ' X, vertical moves Z. For example, (10,10) to (13,11) has |3| > |1|, so X rises by 0.05.
        If e.MiddleButton = MouseButtonState.Pressed Then
            Dim pos As Point = Mouse.GetPosition(Me)

            If Math.Abs(pos.X - position.X) > Math.Abs(pos.Y - position.Y) Then
                If pos.X > position.X Then
                    Me.Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                Else
                    Me.Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                End If
            Else
                If pos.Y > position.Y Then
                    Me.Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                Else
                    Me.Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                End If
            End If
            position = pos
        End If
        ' The left button rotates in 1.5 degree steps. A mostly horizontal move turns rotX;
        ' otherwise rotY turns.
        If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
            Dim pos As Point = Mouse.GetPosition(Me)
            If Math.Abs(pos.X - position.X) > Math.Abs(pos.Y - position.Y) Then
                If pos.X > position.X Then
                    Me.rotX.Angle += 1.5
                Else
                    Me.rotX.Angle -= 1.5
                End If
            Else
                ' On an exact diagonal, such as (10,10) to (12,12), rotZ also turns by 1.5 along
                ' with rotY.
                If Math.Abs(pos.X - position.X) = Math.Abs(pos.Y - position.Y) Then
                    If pos.X > position.X Then
                        Me.rotZ.Angle += 1.5
                    Else
                        Me.rotZ.Angle -= 1.5
                    End If

                End If
                If pos.Y > position.Y Then
                    rotY.Angle += 1.5
                Else
                    rotY.Angle -= 1.5
                End If
            End If
            position = pos
        End If
        CType(Model, Model3dViewModel).LivePreview = livePreviewSave

    End Sub


    Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs)

        ' Deltas of magnitude 200 or more are ignored, while a single 120 notch passes.
        If e.Delta >= 200 OrElse e.Delta <= -200 Then
            Return
        End If


        Dim livePreviewSave As Boolean = CType(Model, Model3dViewModel).LivePreview
        CType(Model, Model3dViewModel).LivePreview = True

        ' Each notch changes all three axes by 0.2 so that they stay equal. For example, 1.9
        ' becomes 2.1 and CheckScale then brings it back to 2.
        If e.Delta > 0 Then
            Me.ScaleTransform.ScaleY += 0.2
            Me.ScaleTransform.ScaleX += 0.2
            Me.ScaleTransform.ScaleZ += 0.2

        Else
            Me.ScaleTransform.ScaleY -= 0.2
            Me.ScaleTransform.ScaleX -= 0.2
            Me.ScaleTransform.ScaleZ -= 0.2
        End If


        ' The Boolean result of CheckScale is not used here; the call only enforces the range.
        CheckScale()

        CType(Model, Model3dViewModel).LivePreview = livePreviewSave

    End Sub

    ''' <summary>
    ''' Only ScaleY is tested, because the wheel handler changes all three axes by the same step.
    ''' Above 2 the scale is set back to 2; below 0.1 it is held at 0.1.
    ''' </summary>
    Function CheckScale() As Boolean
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

    Private Sub ZAM3DViewport3D_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs)

        If e.RightButton = MouseButtonState.Pressed Then
        End If
    End Sub
#End Region

#Region "Checkboxes handlers"
    ''' <summary>
    ''' Holds the most recent ShadowEffect so that Unchecked can remove that same instance.
    ''' </summary>
    Public shadowModel As ShadowEffect
    Private Sub Shadow_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' A new effect is built from the current DataContext on every check.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        If ZAM3DViewport3D.Children.Contains(shadowModel) Then
            ZAM3DViewport3D.Children.Remove(shadowModel)
        End If
    End Sub

    Public Sub AddReflection()
        ' Exits unless the reflection viewport is visible and the control has loaded.
        If Not (Me.reflectionViewPort.Visibility = System.Windows.Visibility.Visible AndAlso Me.is_Loaded) Then Return

        Dim modelReflector As New ReflectionEffect()

        ' MemberRef receives a copy of the current child values of MemberModel, so the reflection
        ' mirrors the model as it is now.
        MemberRef.Children = MemberModel.Children.CloneCurrentValue()

        Dim model As Model3dViewModel = TryCast(Me.DataContext, Model3dViewModel)

        ' The opacity mask uses the view model's ReflectionStrength and BackgroundColor.
        modelReflector.AddOpacityMask(Me.MemberRef, model.ReflectionStrength, model.BackgroundColor)
    End Sub

    Private Sub reflectionViewPort_IsVisibleChanged(ByVal sender As System.Object, ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        AddReflection()
    End Sub

    Private is_Loaded As Boolean

    Private Sub UserControl_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The flag must be set before AddReflection, or its guard would return early.
        Me.is_Loaded = True
        Me.AddReflection()
    End Sub

#End Region


End Class
End Namespace
