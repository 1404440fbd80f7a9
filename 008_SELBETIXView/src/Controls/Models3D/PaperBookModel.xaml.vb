' A WPF user control that shows a 3D paper book model and lets the user move the view with the
' mouse. Middle-drag pans the camera, left-drag turns three axis rotations, and the wheel scales
' the model evenly, with CheckScale keeping the scale in range. Each of these handlers turns the
' view model's LivePreview on for the change and then restores the saved value. Shadow and
' reflection effects are added to the viewport when needed. Reflections are built only after
' Loaded has run and the reflection viewport is visible.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.View.Windows3D

Namespace Controls.Models3D
    Public Class PaperBookModel : Inherits UserControl

#Region "Variables Model"
        ''' <summary>
        ''' Reference point for the next drag step. Both middle-drag and left-drag read it and reset
        ''' it to the pointer after each step, so each step compares against the last handled point.
        ''' </summary>
        Private position As Point
        Public shadowModel As ShadowEffect
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns Nothing when DataContext is not a PaperBookViewModel, but the mouse handlers use
        ''' it without a check.
        ''' </summary>
        Public ReadOnly Property Model() As PaperBookViewModel
            Get
                Return TryCast(Me.DataContext, PaperBookViewModel)
            End Get
        End Property

#End Region

#Region "Mouse Events"

#Region "Track Ball Decorator Mouse Events"
        ''' <summary>
        ''' Each move shifts the camera or a rotation by a fixed amount, so speed depends on how
        ''' many events arrive, not on the distance moved.
        ''' </summary>
        Private Sub TrackballDecorator_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
            Dim savedPreview = Model.LivePreview
            Model.LivePreview = True
            If e.MiddleButton = System.Windows.Input.MouseButtonState.Pressed Then
                Dim p As Point = System.Windows.Input.Mouse.GetPosition(Me)
                ' The dominant axis wins. Moving from (10,10) to (15,12) gives |dx| 5 over |dy| 2,
                ' so camera X grows by 0.05. On a tie, the vertical branch runs. Vertical drags
                ' move the camera along Z, not Y.
                If Math.Abs(p.X - position.X) > Math.Abs(p.Y - position.Y) Then

                    If p.X > position.X Then
                        Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                    End If
                Else
                    If p.Y > position.Y Then
                        Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                    Else
                        Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                    End If
                End If
                Me.position = p
            End If
            ' If the middle button is also down, position was just set to this same point, so no
            ' rotation happens in that event.
            If e.LeftButton = System.Windows.Input.MouseButtonState.Pressed AndAlso System.Windows.Input.Mouse.GetPosition(Me) <> position Then
                Dim p = System.Windows.Input.Mouse.GetPosition(Me)
                If Math.Abs(p.X - position.X) > Math.Abs(p.Y - position.Y) Then
                    If p.X > position.X Then
                        rotX.Angle += 1.5
                    Else
                        rotX.Angle -= 1.5
                    End If
                Else
                    ' On an exact diagonal, such as dx 3 and dy -3, rotZ changes with the X
                    ' direction, and rotY still changes below.
                    If Math.Abs(p.X - position.X) = Math.Abs(p.Y - position.Y) Then
                        If p.X > position.X Then
                            rotZ.Angle += 1.5
                        Else
                            rotZ.Angle -= 1.5
                        End If
                    End If

                    If p.Y > position.Y Then
                        rotY.Angle += 1.5
                    Else
                        rotY.Angle -= 1.5
                    End If
                End If
                Me.position = p
            End If
            Model.LivePreview = savedPreview
        End Sub


        Private Sub TrackballDecorator_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs)
            ' Wheel deltas of 200 or more in either direction are ignored. A standard notch of 120
            ' passes.
            If e.Delta < 200 AndAlso e.Delta > -200 Then
                Dim savedPreview = Model.LivePreview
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
                ' ScaleY at 0.2 with the wheel down becomes 0.0, and CheckScale raises all three
                ' axes back to 0.1.
                CheckScale()
                Model.LivePreview = savedPreview
            End If
        End Sub

        ''' <summary>
        ''' Keeps ScaleY within 0.1 to 2.0. Overshooting the top snaps back to 2.0 (1.9 +
        ''' 0.2 = 2.1 gives 2.0). Only ScaleY is checked, so X and Z must always change
        ''' together with it.
        ''' </summary>
        Public Function CheckScale() As Object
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
            Return Nothing
        End Function

#End Region

#End Region

#Region "Shadow"

        ''' <summary>
        ''' A new ShadowEffect is built from the current DataContext on each check. Unchecked
        ''' removes only the instance held in shadowModel.
        ''' </summary>
        Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)
            shadowModel = New ShadowEffect(DataContext)
            Me.ZAM3DViewport3D.Children.Add(shadowModel)
        End Sub

        Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
            If Me.ZAM3DViewport3D.Children.Contains(shadowModel) Then
                Me.ZAM3DViewport3D.Children.Remove(shadowModel)
            End If
        End Sub
#End Region

#Region "Reflections"
        ''' <summary>
        ''' The reflection groups are replaced by clones of the live model's current children, so
        ''' the reflection matches the model at call time. The mask always goes on the opacity and
        ''' first-action groups. NoOpacityRef gets it only when ReflectionStrength is 0. DataContext
        ''' must cast to Model3dViewModel here.
        ''' </summary>
        Public Sub AddReflection()
            If Me.DataContext IsNot Nothing AndAlso reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded Then
                Dim reflection As ReflectionEffect = New ReflectionEffect()
                OpacityBookRef.Children = ModelBook.Children.CloneCurrentValue()
                FirstActionRef.Children = FirstActionModel.Children.CloneCurrentValue()
                NoOpacityRef.Children = NoOpacityModel.Children.CloneCurrentValue()

                Dim modelVM = TryCast(Me.DataContext, Model3dViewModel)
                reflection.AddOpacityMask(OpacityBookRef, modelVM.ReflectionStrength, modelVM.BackgroundColor)
                reflection.AddOpacityMask(FirstActionRef, modelVM.ReflectionStrength, modelVM.BackgroundColor)

                If (TryCast(Me.DataContext, Model3dViewModel).ReflectionStrength = 0) Then
                    reflection.AddOpacityMask(NoOpacityRef, modelVM.ReflectionStrength, modelVM.BackgroundColor)
                End If

            End If

        End Sub

        ''' <summary>
        ''' This and Loaded are the two entry points. Visibility changes before load are ignored
        ''' because of the is_Loaded check.
        ''' </summary>
        Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
            AddReflection()
        End Sub
#End Region

#Region "Photo Material"
        ''' <summary>
        ''' Climbs the visual tree until it reaches a PreviewWindow, so this control must sit inside
        ''' one. That window is then told to switch paper book mode, and this control hides itself.
        ''' </summary>
        Private Sub BendedCheckBox_Checked(sender As Object, e As RoutedEventArgs)
            Dim parent As UIElement = Me
            While ((TryCast(parent, PreviewWindow)) Is Nothing)
                parent = DirectCast(VisualTreeHelper.GetParent(parent), UIElement)
            End While

            TryCast(parent, PreviewWindow).ChangePaperBook(True)
            Me.Visibility = Visibility.Collapsed
        End Sub

#End Region

        ''' <summary>
        ''' Set once in Loaded and never cleared. It gates AddReflection so reflections are not
        ''' built before the control has loaded.
        ''' </summary>
        Dim is_Loaded As Boolean

        Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
            is_Loaded = True
            AddReflection()
        End Sub

    End Class
End Namespace
