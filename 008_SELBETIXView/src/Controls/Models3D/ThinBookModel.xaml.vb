' Lets the user turn, pan and zoom a 3D book model with the mouse, and keeps a shadow and a
' mirrored reflection in step with it. The wheel scales all three axes together within bounds set
' by CheckScale. A middle drag pans the camera, and a left drag turns the rotX, rotY and rotZ
' transforms. Both drag paths measure movement against the shared position field. Each mouse
' handler forces LivePreview to True on the view model while it works, then puts back the value it
' found. Reflection copies are rebuilt after the control loads and whenever the reflection
' viewport's visibility changes.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Media3D
Imports _3DTools
Imports <xmlns:ns="clr-namespace:_3DTools">
Imports <xmlns:v="clr-namespace:SELBETIX.Core.ViewModels;assembly=SELBETIX.Core">
Imports System.Windows.Media.Effects

Namespace Controls.Models3D
Public Class ThinBookModel

    Public ReadOnly Property Model() As SELBETIX.Core.ViewModels.ThinBookViewModel
        Get
            Return TryCast(Me.DataContext, SELBETIX.Core.ViewModels.ThinBookViewModel)
        End Get
    End Property
    Private position As Point
    Public shadowModel As ShadowEffect

    Private Sub TrackballDecorator_MouseWheel(sender As Object, e As MouseWheelEventArgs)
        ' Only deltas strictly between -200 and 200 are handled, so one standard notch of 120
        ' scales the model and larger combined deltas are ignored.
        If (e.Delta < 200 AndAlso e.Delta > -200) Then
            ' DataContext must be a Model3dViewModel here, or the cast yields Nothing and reading
            ' LivePreview throws.
            Dim liveState = DirectCast(Model, SELBETIX.Core.ViewModels.Model3dViewModel).LivePreview
            DirectCast(Model, SELBETIX.Core.ViewModels.Model3dViewModel).LivePreview = True
            If e.Delta > 0 Then
                ' From 1.0, each notch up adds 0.2, and CheckScale pulls the scale back to 2.0
                ' once ScaleY goes past it. Notching down from 1.0 ends near 0.0, which CheckScale
                ' raises to 0.1.
                ScaleTransform.ScaleY += 0.2
                ScaleTransform.ScaleX += 0.2
                ScaleTransform.ScaleZ += 0.2
            Else
                ScaleTransform.ScaleY -= 0.2
                ScaleTransform.ScaleX -= 0.2
                ScaleTransform.ScaleZ -= 0.2
            End If
            CheckScale()
            DirectCast(Model, SELBETIX.Core.ViewModels.Model3dViewModel).LivePreview = liveState
        End If

    End Sub
    Private Sub TrackballDecorator_MouseMove(sender As Object, e As MouseEventArgs)

        Dim liveState = DirectCast(Model, SELBETIX.Core.ViewModels.Model3dViewModel).LivePreview

        DirectCast(Model, SELBETIX.Core.ViewModels.Model3dViewModel).LivePreview = True
        If e.MiddleButton = MouseButtonState.Pressed Then


            ' Each event moves the camera a fixed 0.05 along the main direction of the cursor,
            ' however far it went. Vertical mouse motion moves the camera's Z, not its Y.
            Dim currentPosition As Point = Mouse.GetPosition(Me)

            ' From (10,10) to (14,12), |dx| = 4 beats |dy| = 2, so X grows by 0.05. A tie goes to
            ' the Z branch.
            If (Math.Abs(currentPosition.X - position.X) > Math.Abs(currentPosition.Y - position.Y)) Then

                If (currentPosition.X > position.X) Then
                    Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                Else
                    Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                End If
            Else

                If (currentPosition.Y > position.Y) Then
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                Else
                    Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                End If

            End If
            ' position changes only while a button is held, so the first move of a new drag is
            ' measured from where the last drag stopped.
            position = currentPosition
        End If
        ' If the middle button is also held, the block above has already set position to the
        ' cursor, so this test fails and nothing rotates.
        If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> position Then
            Dim currentPosition As Point = Mouse.GetPosition(Me)

            ' A horizontal move turns rotX. A vertical move, or a tie, turns rotY. From (0,0) to
            ' (3,3), both rotZ and rotY grow by 1.5.
            If (Math.Abs(currentPosition.X - position.X) > Math.Abs(currentPosition.Y - position.Y)) Then

                If (currentPosition.X > position.X) Then
                    rotX.Angle += 1.5
                Else
                    rotX.Angle -= 1.5


                End If
            Else
                ' An exact diagonal also turns rotZ, then falls through to rotY.
                If (Math.Abs(currentPosition.X - position.X) = Math.Abs(currentPosition.Y - position.Y)) Then


                    If (currentPosition.X > position.X) Then
                        rotZ.Angle += 1.5
                    Else
                        rotZ.Angle -= 1.5


                    End If
                End If

                If (currentPosition.Y > position.Y) Then
                    rotY.Angle += 1.5
                Else
                    rotY.Angle -= 1.5


                End If

            End If
            position = currentPosition
        End If

        DirectCast(Model, SELBETIX.Core.ViewModels.Model3dViewModel).LivePreview = liveState
    End Sub

    ''' <summary>
    ''' Only ScaleY is tested, and all three axes are set together. A step past 2.0 lands at 2.0.
    ''' The 0.1 floor keeps the model from collapsing or flipping.
    ''' </summary>
    Sub CheckScale()
        If (ScaleTransform.ScaleY > 2.0) Then
            ScaleTransform.ScaleY = 2.0
            ScaleTransform.ScaleX = 2.0
            ScaleTransform.ScaleZ = 2.0
        End If

        If ScaleTransform.ScaleY < 0.1 Then
            ScaleTransform.ScaleY = 0.1
            ScaleTransform.ScaleX = 0.1
            ScaleTransform.ScaleZ = 0.1
        End If
    End Sub

    Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)
        ' Each check builds a new ShadowEffect, and only the latest one is kept in shadowModel for
        ' removal.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)
    End Sub

    Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
        ' The Contains test skips Remove when no shadow was added, for example when shadowModel is
        ' still Nothing.
        If (ZAM3DViewport3D.Children.Contains(shadowModel)) Then
            ZAM3DViewport3D.Children.Remove(shadowModel)
        End If
    End Sub

    ''' <summary>
    ''' AddReflection checks this flag, because IsVisibleChanged can fire before Loaded and the
    ''' copies would then be taken too early.
    ''' </summary>
    Dim is_Loaded As Boolean


    Sub AddReflection()

        If reflectionViewPort.Visibility = Windows.Visibility.Visible AndAlso is_Loaded Then

            Dim reflection As New ReflectionEffect


            ' CloneCurrentValue gives the reflection viewport its own snapshot of the current
            ' children. Later changes to the models show up only after the next call.
            NoActionRef.Children = NoActionModel.Children.CloneCurrentValue
            FirstActionRef.Children = FirstActionModel.Children.CloneCurrentValue
            NoOpacityRef.Children = NoOpacity.Children.CloneCurrentValue


            Dim viewModel As SELBETIX.Core.ViewModels.Model3dViewModel
            viewModel = TryCast(DataContext, SELBETIX.Core.ViewModels.Model3dViewModel)
            reflection.AddOpacityMask(NoActionRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            reflection.AddOpacityMask(FirstActionRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            ' NoOpacityRef gets a mask only when ReflectionStrength is 0. The other two copies get
            ' one every time.
            If ((TryCast(DataContext, SELBETIX.Core.ViewModels.Model3dViewModel)).ReflectionStrength = 0) Then
                reflection.AddOpacityMask(NoOpacityRef, viewModel.ReflectionStrength, viewModel.BackgroundColor)
            End If

        End If

    End Sub

    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)

        AddReflection()

    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        is_Loaded = True
        AddReflection()
    End Sub

    Private Sub BendedCheckBox_Checked(sender As Object, e As RoutedEventArgs)
        ' This control must sit inside a PreviewWindow, which swaps in the bent variant.
        Dim parent As DependencyObject = Me
        ' Walks up the visual parents one by one until it reaches the PreviewWindow.
        While TypeOf parent IsNot PreviewWindow
            parent = VisualTreeHelper.GetParent(parent)
        End While
        DirectCast(parent, PreviewWindow).ChangeThinBook(True)
    End Sub
End Class


''' <summary>
''' Calls neither base handler for mouse move or wheel, so the decorator's own mouse handling is not
''' run for these events.
''' </summary>
Public Class UserTrackball
    Inherits TrackballDecorator

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        'DO NOTHING
        'basicamente devemos fazer esta classe ficar "leves" na tarefa

    End Sub

    ''' <summary>
    ''' Left out as well: the model views scale the model themselves on the wheel.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(e As MouseWheelEventArgs)
    End Sub
End Class
End Namespace
