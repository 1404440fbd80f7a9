' Serializes a thumb-task shape and rebuilds it. The constructor copies the shape's geometry,
' colors and fill image and tags the record as ThumbTaask. CreateGraphics then feeds those values
' back into a new ThumbTaskAdditionalShape.
Imports DrawToolsLib
Imports SELBETIX.Core.AdditionalShapes.Shapes

Namespace AdditionalShapes.Properties
Public Class PropertiesThumbTaskAdditionalShape
    Inherits PropertiesAdditionalShapeBase

    Public Sub New(ByVal image As ThumbTaskAdditionalShape)
        If image Is Nothing Then
            Throw New ArgumentNullException("image")
        End If

        MyBase.Left = image.RectangleTransformed.Left
        MyBase.Top = image.RectangleTransformed.Top
        MyBase.Right = image.RectangleTransformed.Right
        MyBase.Bottom = image.RectangleTransformed.Bottom
        MyBase.LineWidth = image.LineWidth
        MyBase.ObjectColor = image.ObjectColor
        Me.Thickness = image.Thickness

        Me.A = image.A
        Me.R = image.R
        Me.G = image.G
        Me.B = image.B


        If (Not image.ImageBrushTransformed.Clone().ImageSource Is Nothing) Then
            Me.ObjectFillImage = image.ImageBrushTransformed.Clone().ImageSource.Clone()
        Else
            Me.ObjectFillImage = Nothing
        End If
        AdditionalShapeBase = image
        AdditionalMark = AdditionalMarks.ThumbTaask
    End Sub
    ''' <summary>
    ''' Allows to create this shape on canvas
    ''' </summary>
    ''' <param name="canvas"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CreateGraphics(ByVal canvas As DrawingCanvas) As GraphicsBase
        ' AdditionalShapeBase must be set before this runs, because it is dereferenced here for
        ' the line scale and below for the Id; the copying constructor sets it.
        Dim image As GraphicsBase = New ThumbTaskAdditionalShape(MyBase.Left, MyBase.Top, MyBase.Right, MyBase.Bottom, Me.Thickness, LineWidth, ObjectFillImage, AdditionalShapeBase.ActualLineScale, A, R, G, B)
        ' An Id of 0 counts as unset, so the new shape keeps its own default Id and selection; any
        ' other Id is carried over with the selection state, e.g. Id 7 selected stays Id 7
        ' selected.
        If AdditionalShapeBase.Id <> 0 Then
            image.Id = AdditionalShapeBase.Id
            image.IsSelected = AdditionalShapeBase.IsSelected
        End If
        Return image

    End Function
End Class
End Namespace
