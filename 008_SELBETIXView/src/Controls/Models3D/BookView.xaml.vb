Namespace Controls.Models3D
    Public Class BookView

        Public Sub New()

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().

        End Sub
        ''' <summary>
        ''' positionX shifts the model itself, so the visual's rotations and scale apply after it.
        ''' </summary>
        Public Sub New(ByVal positionX As Double, ByVal front As System.Windows.Media.Media3D.Material, ByVal spine As System.Windows.Media.Media3D.Material)

            ' Cet appel est requis par le concepteur.
            InitializeComponent()

            ' Ajoutez une initialisation quelconque après l'appel InitializeComponent().
            BookActionTransform.OffsetX = positionX

            ' Both front planes always receive the same front material.
            Front1Plane.Material = front
            Front2Plane.Material = front
            SpinePlane.Material = spine


        End Sub
    End Class
End Namespace
