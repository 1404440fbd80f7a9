Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Windows
''' <summary>
''' Flip and rotation both go through RenderTransform; each call sets a group that holds
''' the current flip and the current rotation together.
''' </summary>
Public Class DrawingFieldControl
    Inherits Canvas
    Private RotateAngle As Integer = 0
    Private FlipHoriz As Integer = 1
    Private FlipVert As Integer = 1

    Public Sub FlipVertical()
        FlipVert *= -1
        doFlip()
    End Sub
    Public Sub FlipHorizontal()
        FlipHoriz *= -1
        doFlip()
    End Sub
    Public Sub RotateCW()
        RotateAngle = (RotateAngle + 90) Mod 360
        doRotate()
    End Sub
    Public Sub RotateCCW()
        ' VB Mod keeps the sign of the dividend, so counterclockwise steps give 0, -90, -180,
        ' -270, then 0 again.
        RotateAngle = (RotateAngle - 90) Mod 360
        doRotate()
    End Sub
    ''' <summary>
    ''' The centre comes from the current ActualWidth and ActualHeight; a later resize does not move
    ''' it until the next flip or rotation.
    ''' </summary>
    Private Sub doFlip()
        applyTransform()
    End Sub

    Private Sub doRotate()
        applyTransform()
    End Sub

    Private Sub applyTransform()
        Dim group As New TransformGroup()
        group.Children.Add(New ScaleTransform(FlipHoriz, FlipVert, ActualWidth / 2, ActualHeight / 2))
        group.Children.Add(New RotateTransform(RotateAngle, ActualWidth / 2, ActualHeight / 2))
        RenderTransform = group
    End Sub
End Class
End Namespace
