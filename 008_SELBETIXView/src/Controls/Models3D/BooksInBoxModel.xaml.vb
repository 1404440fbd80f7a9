' Displays a 3D box of up to four books whose view, rotation, scale, shadow and reflection follow
' the mouse and a BooksInBoxViewModel taken from the DataContext. Middle-drag moves the camera,
' left-drag changes the model's angle properties and the wheel changes its three scaling
' properties, each done with LivePreview held True and then restored. When the DataContext
' changes, book models are built and added to Cover, with their vertical offsets bound to
' view-model properties named in ActionsNameList. AddReflection builds a mirrored copy of the box
' and books once the control is loaded and the reflection viewport is visible.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Media3D
Imports VELDATIX.Shared.Templates
Imports SELBETIX.Core
Imports SELBETIX.Core.ViewModels

Namespace Controls.Models3D
Public Class BooksInBoxModel
    Inherits UserControl

    ''' <summary>
    ''' Last mouse point, relative to this control, that a drag acted on; each move is compared with
    ''' it to choose the axis and direction.
    ''' </summary>
    Private position As Point
    Public shadowModel As ShadowEffect
    ''' <summary>
    ''' Set by Loaded; AddReflection does nothing until it is True.
    ''' </summary>
    Private is_Loaded As Boolean

    ''' <summary>
    ''' Builds four new BookView objects on every read, with first arguments 0, 0.14, 0.28 and 0.42,
    ''' so each read gives fresh objects and an index above 3 throws.
    ''' </summary>
    Public ReadOnly Property BooksList() As List(Of BookView)
        Get
            Return New List(Of BookView) From {
            New BookView(0, Me.Model.Book1Front, Me.Model.Book1Spine),
            New BookView(0.14, Me.Model.Book2Front, Me.Model.Book2Spine),
            New BookView(0.28, Me.Model.Book3Front, Me.Model.Book3Spine),
            New BookView(0.42, Me.Model.Book4Front, Me.Model.Book4Spine)
        }
        End Get
    End Property

    Public ReadOnly Property Model() As BooksInBoxViewModel
        Get
            ' TryCast yields Nothing for any other DataContext type; the mouse and wheel handlers
            ' dereference this without a check, so they need a BooksInBoxViewModel.
            Return TryCast(Me.DataContext, BooksInBoxViewModel)
        End Get
    End Property

    Private Sub TrackballDecorator_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim oldLiveReview As Boolean = Me.Model.LivePreview
        Me.Model.LivePreview = True
        If e.MiddleButton = MouseButtonState.Pressed Then
            Dim currentPosition As Point = Mouse.GetPosition(Me)

            ' The larger of the horizontal and vertical moves picks the axis, and a tie counts as
            ' vertical: moving from (10,10) to (13,11) shifts the camera 0.05 along +X, while
            ' vertical moves shift it along Z.
            If (Math.Abs(currentPosition.X - Me.position.X) > Math.Abs(currentPosition.Y - Me.position.Y)) Then
                If (currentPosition.X > Me.position.X) Then
                    Me.Camera.Position = New Point3D(Camera.Position.X + 0.05, Camera.Position.Y, Camera.Position.Z)
                Else
                    Me.Camera.Position = New Point3D(Camera.Position.X - 0.05, Camera.Position.Y, Camera.Position.Z)
                End If
            Else
                If (currentPosition.Y > Me.position.Y) Then
                    Me.Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z + 0.05)
                Else
                    Me.Camera.Position = New Point3D(Camera.Position.X, Camera.Position.Y, Camera.Position.Z - 0.05)
                End If

            End If
            ' The stored point only advances while a button is held, so the first move of a new
            ' drag is compared with where the last drag stopped.
            Me.position = currentPosition
        End If


        ' Skipped when the pointer has not left the stored point, so the tie test below never sees
        ' two zero distances.
        If e.LeftButton = MouseButtonState.Pressed AndAlso Mouse.GetPosition(Me) <> Me.position Then
            Dim currentPosition As Point = Mouse.GetPosition(Me)

            If (Math.Abs(currentPosition.X - Me.position.X) > Math.Abs(currentPosition.Y - Me.position.Y)) Then
                'Dragged horizontaly
                If (currentPosition.X > Me.position.X) Then
                    'Dragged to the right
                    Me.Model.XAngleModel += 1.5
                Else
                    'Dragged to the left
                    Me.Model.XAngleModel -= 1.5
                End If
            Else
                ' An exact diagonal, such as (10,10) to (12,12), also turns the Z angle by 1.5,
                ' and then the Y angle changes as for any vertical move.
                If (Math.Abs(currentPosition.X - Me.position.X) = Math.Abs(currentPosition.Y - Me.position.Y)) Then
                    If (currentPosition.X > Me.position.X) Then
                        'Dragged to the right
                        Me.Model.ZAngleModel += 1.5
                    Else
                        'Dragged to the left
                        Me.Model.ZAngleModel -= 1.5
                    End If
                End If

                If (currentPosition.Y > Me.position.Y) Then
                    'Dragged to the bottom
                    Me.Model.YAngleModel += 1.5
                Else
                    'Dragged to the top
                    Me.Model.YAngleModel -= 1.5
                End If
            End If

            Me.position = currentPosition
        End If
        Me.Model.LivePreview = oldLiveReview
    End Sub


    Private Sub TrackballDecorator_MouseWheel(ByVal sender As Object, ByVal e As MouseWheelEventArgs)
        ' Only deltas strictly between -200 and 200 act, so a 120 notch scales each axis by 0.2
        ' while a 240 burst is ignored; a delta of 0 takes the shrinking branch.
        If (e.Delta < 200 AndAlso e.Delta > -200) Then
            Dim oldLiveReview As Boolean = Me.Model.LivePreview
            Me.Model.LivePreview = True
            If e.Delta > 0 Then
                Me.Model.YScaling += 0.2
                Me.Model.XScaling += 0.2
                Me.Model.ZScaling += 0.2
            Else
                Me.Model.YScaling -= 0.2
                Me.Model.XScaling -= 0.2
                Me.Model.ZScaling -= 0.2
            End If
            ' Clamping happens before LivePreview is restored, so the out-of-range value is
            ' replaced while LivePreview is still True.
            CheckScale()
            Me.Model.LivePreview = oldLiveReview
        End If
    End Sub

    ''' <summary>
    ''' Only YScaling is tested, and all three axes are reset together. Going over 2 snaps back to
    ''' 2, so 1.9 + 0.2 = 2.1 becomes 2.
    ''' </summary>
    Sub CheckScale()
        If Me.Model.YScaling > 2 Then
            Me.Model.YScaling = 2
            Me.Model.XScaling = 2
            Me.Model.ZScaling = 2
        End If

        ' In floating point 0.3 - 0.2 is slightly under 0.1, so this also snaps it to 0.1.
        If Me.Model.YScaling < 0.1 Then
            Me.Model.YScaling = 0.1
            Me.Model.XScaling = 0.1
            Me.Model.ZScaling = 0.1
        End If
    End Sub

    Private Sub Shadow_Checked(sender As Object, e As RoutedEventArgs)

        ' Each check makes a new ShadowEffect from the current DataContext; only the latest one is
        ' kept in shadowModel for Unchecked to remove.
        shadowModel = New ShadowEffect(DataContext)
        ZAM3DViewport3D.Children.Add(shadowModel)

    End Sub

    Private Sub Shadow_Unchecked(sender As Object, e As RoutedEventArgs)
        If (ZAM3DViewport3D.Children.Contains(shadowModel)) Then
            ZAM3DViewport3D.Children.Remove(shadowModel)
        End If
    End Sub

    ''' <summary>
    ''' Both this handler and Loaded call AddReflection, which acts only when both conditions hold,
    ''' so whichever event comes last builds the reflection.
    ''' </summary>
    Private Sub reflectionViewPort_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        AddReflection()
    End Sub

    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        is_Loaded = True
        AddReflection()
    End Sub

    Sub AddReflection()
        If (reflectionViewPort.Visibility = Visibility.Visible AndAlso is_Loaded) Then
            ' CloneCurrentValue copies the box's current children into the reflection groups,
            ' replacing whatever they held.
            Me.BoxOpacityRef.Children = BoxOpacityModel.Children.CloneCurrentValue()
            Me.BoxNoOpacityRef.Children = Me.BoxNoOpacityModel.Children.CloneCurrentValue()

            ' The copies of the books are rebuilt each time, like the box's.
            Me.BooksListRef.Children.Clear()
            ' A BooksCount above 4 would index past BooksList; each book gets the view-model's
            ' Paper material before its model is added.
            For j = 0 To Me.Model.BooksCount - 1
                Dim book As BookView = Me.BooksList(j)
                book.Plane08OR85GR86.Material = Me.Model.Paper
                Me.BooksListRef.Children.Add(book.BookModel)
            Next
            Dim i = 0
            For Each g As Model3DGroup In BooksListRef.Children
                ' The path is the name at index i; OneWay with the DataContext as source means
                ' view-model changes move the reflected book, never the reverse.
                Dim binding As Binding = New Binding(Me.Model.ActionsNameList(i))

                binding.Source = DataContext
                binding.Mode = BindingMode.OneWay
                ' Each book's Transform is its TranslateTransform3D (BookActionTransform). Its
                ' OffsetY follows the view-model property named in ActionsNameList at the same
                ' index.
                BindingOperations.SetBinding(CType(g.Transform, TranslateTransform3D), TranslateTransform3D.OffsetYProperty, binding)
                i += 1
                ' Stops once the names run out, so any further children stay unbound.
                If (i >= Me.Model.ActionsNameList.Count) Then Exit For
            Next

        End If
    End Sub

    Private Sub UserControl_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
        ' Before its template is swapped, the old view is handed the next model, of another type.
        If Me.Model Is Nothing Then Return
        ' The same four books as BooksList, built once here so each index refers to one object.
        Dim list = New List(Of BookView) From {
    New BookView(0, Me.Model.Book1Front, Me.Model.Book1Spine),
    New BookView(0.14, Me.Model.Book2Front, Me.Model.Book2Spine),
    New BookView(0.28, Me.Model.Book3Front, Me.Model.Book3Spine),
    New BookView(0.42, Me.Model.Book4Front, Me.Model.Book4Spine)
    }

        ' Each of the first BooksCount books gets its offset bound and is added to Cover, so
        ' ActionsNameList needs at least BooksCount entries.
        For j = 0 To Me.Model.BooksCount - 1
            Dim binding As Binding = New Binding(Me.Model.ActionsNameList(j))

            binding.Source = DataContext
            binding.Mode = BindingMode.OneWay
            BindingOperations.SetBinding(list(j).BookActionTransform, TranslateTransform3D.OffsetYProperty, binding)
            Cover.Children.Add(list(j).BookModel)
        Next
    End Sub
End Class
End Namespace
