' Base for additional shapes drawn as images. It adds a border thickness and separate A, R, G and
' B bytes to GraphicsImage. Each subclass must supply Refresh, which rebuilds the shape's picture
' from a border color.
Imports System.Windows.Media

Namespace AdditionalShapes.Shapes
Public MustInherit Class AdditionalShapeBase
    Inherits DrawToolsLib.GraphicsImage

    Public Sub New()
        MyBase.New()
        ' Thickness starts at 2.0, so a shape built without explicit values still has a usable
        ' border thickness.
        f_thickness = 2.0
    End Sub

    ''' <summary>
    ''' Allows to refresh additional shape
    ''' </summary>
    ''' <param name="colorBorder">Color to fill </param>
    ''' <param name="_thickness">Thickness of child control</param>
    ''' <param name="colorFill">Color of background</param>
    ''' <remarks></remarks>
    Public MustOverride Sub Refresh(ByVal colorBorder As Color, ByVal _thickness As Double, ByVal colorFill As Color)


    ''' <summary>
    ''' Plain stored value with no validation here, so a zero or negative thickness passes through
    ''' unchanged.
    ''' </summary>
    Public Property Thickness() As Double
        Get
            Return Me.f_thickness
        End Get
        Set(ByVal value As Double)
            Me.f_thickness = value
        End Set
    End Property
    ''' <summary>
    ''' These bytes are stored apart from ObjectColor; setting them here does not change the drawn
    ''' color.
    ''' </summary>
    Private f_a As Byte

    Public Property A() As Byte
        Get
            Return Me.f_a
        End Get
        Set(ByVal value As Byte)
            Me.f_a = value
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

    Private f_thickness As Double

End Class
End Namespace
