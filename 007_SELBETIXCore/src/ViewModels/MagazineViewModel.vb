' Holds the 3D view state for a magazine model: two page materials, reflection, RfOp and shadow
' values, a fixed camera start and a shadow X angle. Only YAngleModel carries logic. While
' LivePreview is true it stores the angle and, for angles under 90 in size, sets YOffset and
' XOffset from CalcValue over two angle bands. YOffset and XOffset are not overridden here, so
' their storage comes from Model3dViewModel.
Imports System.Windows.Media.Media3D

Namespace ViewModels
    Public Class MagazineViewModel
        Inherits Model3dViewModel

        ''' <summary>
        ''' ImageToMaterial is called on every read; nothing is cached here.
        ''' </summary>
        Public ReadOnly Property Paper As Material
            Get
                Return Me.ImageToMaterial("SELBETIX.View.Pages.png")
            End Get
        End Property
        Public ReadOnly Property PaperHorizontal As Material
            Get
                Return Me.ImageToMaterial("SELBETIX.View.PagesHorizontal.png")
            End Get
        End Property
        Private f_ReflectionPosition As Point3D
        Public Overrides Property ReflectionPosition As Point3D
            Get
                Return f_ReflectionPosition
            End Get
            Set(value As Point3D)
                f_ReflectionPosition = value
                NotifyPropertyChanged("ReflectionPosition")
            End Set
        End Property
        Private f_RfOpPosition As Point3D
        Public Overrides Property RfOpPosition As Point3D
            Get
                Return f_RfOpPosition
            End Get
            Set(value As Point3D)
                f_RfOpPosition = value
                NotifyPropertyChanged("RfOpPosition")
            End Set
        End Property

        ''' <summary>
        ''' Get Camera start position.
        ''' </summary>
        ''' <returns>returns new Point3D</returns>
        Public Overrides ReadOnly Property Camera_Start As Point3D
            Get
                Return New Point3D(-0.08, -1.88709, 0.20174789915966385)
            End Get

        End Property
        Private f_shadowPosition As Point3D
        Public Overrides Property ShadowPosition As Point3D
            Get
                Return f_shadowPosition
            End Get
            Set(value As Point3D)
                f_shadowPosition = value
                NotifyPropertyChanged("ShadowPosition")
            End Set
        End Property
        Private f_AngelX As Double
        Public Overrides Property ShadowAngelX() As Double
            Get

                Return f_AngelX
            End Get
            Set(ByVal value As Double)
                f_AngelX = value
                NotifyPropertyChanged("ShadowAngelX")
            End Set
        End Property
        Dim y_angle_model As Double
        Public Overrides Property YAngleModel As Double
            Get
                Return Me.y_angle_model
            End Get
            Set(value As Double)
                ' Outside live preview the angle is dropped and no change is reported.
                If Me.LivePreview Then
                    Me.y_angle_model = value
                    ' The bands use the absolute angle. An angle of 90 and beyond matches no
                    ' band and keeps the previous offsets.
                    If Math.Abs(value) < 40 Then
                        Me.YOffset = Me.CalcValue(0, 40, 0, 0.2, Math.Abs(value))
                        Me.XOffset = 0
                    End If
                    ' Unlike the first band, XOffset here keeps the turn direction. Both 60 and
                    ' -60 get their size from CalcValue(40, 90, 0, 0.1, 60), and the sign is then
                    ' flipped for -60.
                    If Math.Abs(value) < 90 AndAlso Math.Abs(value) >= 40 Then
                        Me.YOffset = Me.CalcValue(40, 90, 0.2, 0, Math.Abs(value))
                        Me.XOffset = Me.CalcValue(40, 90, 0, 0.1, Math.Abs(value))
                        If value < 0 Then
                            Me.XOffset = Me.XOffset * -1
                        End If
                    End If
                    NotifyPropertyChanged("YAngleModel")
                End If
            End Set
        End Property

    End Class
End Namespace
