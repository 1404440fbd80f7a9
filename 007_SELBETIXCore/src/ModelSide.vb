' Describes one side of a model: its starting size, name, type, an active flag and the previews
' shown for it. Once an editor is attached through WindowLink, the side re-renders its preview on
' the editor's mouse moves. It does this by rendering the editor view and cropping it to the
' selected layer's canvas. Each new image is announced through PropertyChanged from BaseModelSide,
' so bound images refresh. Preview3DImageSource crops any image it is given by the same rule, so
' it also needs an editor with a selected layer.
Imports SELBETIX.Core.Windows
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Класс реализующий свойства конкретной стороны
''' </summary>
''' <remarks></remarks>
Public Class ModelSide : Inherits BaseModelSide

#Region "Fields"
    Private f_Width As Double
    Private f_height As Double
    ''' <summary>
    ''' The editor this side is drawn in; Nothing until WindowLink is set, and ImageSourseUpdate
    ''' skips its work while it is Nothing.
    ''' </summary>
    Private f_WindowLink As EditorWindowUIControl
    Private f_SideName As String
    Private f_SideType As SideTypes
    Private f_previewImageSource As System.Windows.Media.ImageSource
    Private f_IsActive As Boolean = True
    Private f_preview3DImageSource As System.Windows.Media.ImageSource
    Private f_previewImage As System.Windows.Controls.Image
    ''' <summary>
    ''' White by default; only the colour constructor changes it at creation.
    ''' </summary>
    Private torus_Color As System.Windows.Media.Color = System.Windows.Media.Colors.White
#End Region

#Region "Constructor"

    Public Sub New()
        ' Width and height are 0 here.
        MyClass.New(0, 0, String.Empty, SideTypes.No, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal width As Double, ByVal height As Double, ByVal sideName As String)
        MyClass.New(width, height, sideName, SideTypes.No, Nothing, Nothing)
    End Sub

    Public Sub New(ByVal width As Double, ByVal height As Double, ByVal sideName As String, ByVal sideType As SideTypes)
        MyClass.New(width, height, sideName, sideType, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The first three constructors chain here. The preview source is kept as given, without
    ''' cropping, and no MouseMove handler is hooked, because the editor is stored in the field
    ''' directly and not through WindowLink.
    ''' </summary>
    Public Sub New(ByVal width As Double, ByVal height As Double, ByVal sideName As String, ByVal sideType As SideTypes, ByVal windowLink As EditorWindowUIControl, ByVal previewImageSource As System.Windows.Media.ImageSource)

        f_Width = width
        f_height = height
        f_WindowLink = windowLink
        If sideName = "Torus" Then
            System.Windows.MessageBox.Show("Torus")
        End If
        f_SideName = sideName
        f_SideType = sideType
        f_previewImageSource = previewImageSource

    End Sub

    ''' <summary>
    ''' Builds a side named Torus that carries only a colour; width and height stay 0 and no editor
    ''' or preview is attached, since the full constructor is not run.
    ''' </summary>
    Public Sub New(color As System.Windows.Media.Color)
        Me.TorusColor = color
        Me.SideName = "Torus"
    End Sub
    ''' <summary>
    ''' Builds a side known only by name; its sizes stay 0 and no editor or preview is attached.
    ''' </summary>
    Public Sub New(cover As String)
        Me.SideName = cover
    End Sub


#End Region

#Region "Properties"
    Public Property Width() As Double
        Get
            Return f_Width
        End Get
        Set(ByVal value As Double)
            f_Width = value
        End Set
    End Property
    Public Property Height() As Double
        Get
            Return f_height
        End Get
        Set(ByVal value As Double)
            f_height = value
        End Set
    End Property


    Public Property WindowLink() As EditorWindowUIControl
        Get
            Return f_WindowLink
        End Get
        Set(ByVal value As EditorWindowUIControl)
            f_WindowLink = value
            ' Hooks the editor's MouseMove so every pointer move over the editor re-renders the
            ' preview; ImageSourseUpdate takes no parameters, which VB accepts for this event
            ' through relaxed delegate conversion.
            AddHandler f_WindowLink.MouseMove, AddressOf ImageSourseUpdate
            ' Renders a first preview at once instead of waiting for a mouse move.
            ImageSourseUpdate()
            NotifyPropertyChanged("PreviewImageSource")
        End Set
    End Property

    ''' <summary>
    ''' Обновление Preview элементов с id = 'DrawingGrid'
    ''' в соответствии с позицией в Editor Window
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ImageSourseUpdate()
        ' Renders the whole editor view, then crops it to the selected layer's canvas. The crop
        ' starts at the canvas offset inside the view and has the canvas's laid-out size, which
        ' the handles may have changed from this side's Width and Height. For example, a 350 x 400
        ' canvas at (25, 40) gives the rectangle 25, 40, 350, 400.
        If WindowLink IsNot Nothing Then
            ' Without a selected layer there is no canvas to crop to, so the old preview is kept.
            If WindowLink.LayersVM.SelectedLayer Is Nothing Then Exit Sub
            'Сохранение ImageSource с Canvas'а в PreviewImageSource
            PreviewImageSource = Helper.ToPngImageSource(TryCast(WindowLink.View, FrameworkElement))
            Dim viewGrid = TryCast(WindowLink.View, Grid)
            Dim editorCanvas = WindowLink.LayersVM.SelectedLayer.DrawCanvas
            Dim locPoint As System.Windows.Point = editorCanvas.TranslatePoint(New System.Windows.Point(0, 0), viewGrid)

            ' A centred canvas can sit at a half pixel, such as 12.5, so the offsets are rounded.
            ' The laid-out size matches the render even in a drag, before the next layout pass.
            Dim croppedBitmap = New CroppedBitmap(TryCast(PreviewImageSource, BitmapSource), 
                                                  New Int32Rect(CInt(locPoint.X),
                                                                CInt(locPoint.Y),
                                                                CInt(editorCanvas.ActualWidth),
                                                                CInt(editorCanvas.ActualHeight)))

            ' The full render assigned just before is replaced by the crop, so listeners get two
            ' PreviewImageSource notifications per update: the whole view first, then the cropped
            ' side.
            PreviewImageSource = croppedBitmap

        End If
    End Sub

    Public Property SideName() As String
        Get
            Return f_SideName
        End Get
        Set(ByVal value As String)
            f_SideName = value
        End Set
    End Property
    Public Property SideType() As SideTypes
        Get
            Return f_SideType
        End Get
        Set(ByVal value As SideTypes)
            f_SideType = value
        End Set
    End Property

    ''' <summary>
    ''' Every set raises PropertyChanged, even when the same image is assigned again.
    ''' </summary>
    Public Property PreviewImageSource() As System.Windows.Media.ImageSource
        Get
            Return f_previewImageSource
        End Get
        Set(ByVal value As System.Windows.Media.ImageSource)
            f_previewImageSource = value
            NotifyPropertyChanged("PreviewImageSource")
        End Set
    End Property
    Public Property IsActive() As Boolean
        Get
            Return f_IsActive
        End Get
        Set(ByVal value As Boolean)
            f_IsActive = value
            NotifyPropertyChanged("IsActive")
        End Set
    End Property

    Public Property Preview3DImageSource() As System.Windows.Media.ImageSource
        Get
            Return f_preview3DImageSource
        End Get
        Set(ByVal value As System.Windows.Media.ImageSource)
            ' Unlike ImageSourseUpdate, this setter does not check for an editor or a selected
            ' layer, so callers must attach WindowLink and select a layer before assigning.
            Dim viewGrid = TryCast(WindowLink.View, Grid)
            Dim editorCanvas = WindowLink.LayersVM.SelectedLayer.DrawCanvas
            Dim locPoint As System.Windows.Point = editorCanvas.TranslatePoint(New System.Windows.Point(0, 0), viewGrid)

            ' Uses the same crop rule as ImageSourseUpdate: the canvas offset in the view, and
            ' the canvas's laid-out size.
            Dim croppedBitmap = New CroppedBitmap(TryCast(value, BitmapSource), 
                                                  New Int32Rect(CInt(locPoint.X),
                                                                CInt(locPoint.Y),
                                                                CInt(editorCanvas.ActualWidth),
                                                                CInt(editorCanvas.ActualHeight)))

            ' The stored image is the crop, not the value passed in, so reading the property back
            ' returns only the canvas area, such as the 350 x 400 part of a larger render.
            f_preview3DImageSource = croppedBitmap
            NotifyPropertyChanged("Preview3DImageSource")
        End Set
    End Property
    Public Property PreviewImage() As System.Windows.Controls.Image
        Get
            Return f_previewImage
        End Get
        Set(ByVal value As System.Windows.Controls.Image)
            f_previewImage = value
        End Set
    End Property


    Public Property TorusColor() As System.Windows.Media.Color
        Get
            Return torus_Color
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            torus_Color = value
        End Set
    End Property

#End Region

End Class
