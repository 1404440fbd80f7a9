' Holds a serializable snapshot of an additional shape: its transformed bounds, line width, color,
' thickness, ARGB bytes and fill image, plus a reference back to the source shape. The copying
' constructor reads all of these from a live shape. Derived property classes, such as the
' thumb-task one, later use the kept shape reference when they rebuild graphics. AdditionalMark is
' left for subclasses to set as a type tag.
Imports DrawToolsLib

Namespace AdditionalShapes.Properties
Public Class PropertiesAdditionalShapeBase
    Inherits PropertiesGraphicsImage

    ''' <summary>
    ''' Derived constructors that don't call MyBase.New explicitly fall back to this parameterless
    ''' one, which leaves every field at its default.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal image As Shapes.AdditionalShapeBase)
        If image Is Nothing Then
            Throw New ArgumentNullException("image")
        End If

        ' Bounds come from RectangleTransformed, so the snapshot stores the shape's position after
        ' its transform is applied, not the raw rectangle.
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


        ' A null image source gives a null fill image; otherwise the source is reached through
        ' Clone calls and stored.
        If (Not image.ImageBrushTransformed.Clone().ImageSource Is Nothing) Then
            Me.ObjectFillImage = image.ImageBrushTransformed.Clone().ImageSource.Clone()
        Else
            Me.ObjectFillImage = Nothing
        End If
        ' Keeping the live shape lets later code read its Id, selection and line scale when the
        ' graphics are recreated.
        AdditionalShapeBase = image
    End Sub
    Private _fAdditionalShapeBase As Shapes.AdditionalShapeBase
    Public Property AdditionalShapeBase() As Shapes.AdditionalShapeBase
        Get
            Return _fAdditionalShapeBase
        End Get
        Set(ByVal value As Shapes.AdditionalShapeBase)
            _fAdditionalShapeBase = value
        End Set
    End Property
    Private f_thickness As Double

    Public Property Thickness() As Double
        Get
            Return Me.f_thickness
        End Get
        Set(ByVal value As Double)
            Me.f_thickness = value
        End Set
    End Property
    Private f_additionalMark As Integer

    Public Property AdditionalMark() As Integer
        Get
            Return Me.f_additionalMark
        End Get
        Set(ByVal value As Integer)
            Me.f_additionalMark = value
        End Set
    End Property
    Private f_r As Byte

    Public Property R() As Byte
        Get
            Return Me.f_r
        End Get
        Set(ByVal value As Byte)
            Me.f_r = value
        End Set
    End Property
    Private f_g As Byte

    Public Property G() As Byte
        Get
            Return Me.f_g
        End Get
        Set(ByVal value As Byte)
            Me.f_g = value
        End Set
    End Property
    Private f_b As Byte

    Public Property B() As Byte
        Get
            Return Me.f_b
        End Get
        Set(ByVal value As Byte)
            Me.f_b = value
        End Set
    End Property
    Private f_a As Byte

    Public Property A() As Byte
        Get
            Return Me.f_a
        End Get
        Set(ByVal value As Byte)
            Me.f_a = value
        End Set
    End Property
    
End Class
End Namespace
