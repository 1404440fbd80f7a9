' Shows a 3D model preview inside a resizable, clipped area on a canvas. GeneratePreview picks a
' model view model by model type, paints each side's image onto the matching face as a diffuse
' material, samples four edge colours from the front image, and restores the area's size and
' position from the preview view model's current settings when they exist. Eight thumb handlers
' then move and resize ResizingGrid, keeping GridLeft and GridTop in step with its canvas offsets
' and rebuilding MainArea's clip after each change. On closing, the window writes the grid's size
' and location back to the model and calls AddModelSettings, and GeneratePreview reads
' CurrentModelSettings back when it is set.
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core
Imports System.Windows.Interop
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Media3D
Imports SELBETIX.Core.HelperClasses

Public Class PreviewWindow

    ''' <summary>
    ''' Becomes the window's DataContext in GeneratePreview once a side with an image is found; its
    ''' CurrentModel3D is the model that the status bar angles and the Change methods read.
    ''' </summary>
    Public previewViewModel As New PreviewViewModel
    Private statusBarViewModel As New StatusBarViewModel
    ''' <summary>
    ''' Created only in GeneratePreview, so GeneratePreview must run before the save button or
    ''' Window_Closing uses it.
    ''' </summary>
    Private _fileManager As FileManager
    Private model As ImageSource
    Private modelReflection As ImageSource
    ''' <summary>
    ''' These three fields hold the arguments of the last GeneratePreview call for code outside the
    ''' class; nothing in this class reads them back.
    ''' </summary>
    Public f_modelType As ModelTypes
    Public f_modelSides As List(Of ModelSide)
    Public f_hardCover As Boolean
    ''' <summary>
    ''' The first clip is built from ResizingGrid's Width and Height as they stand before the call,
    ''' so both must already be numbers, not Auto.
    ''' </summary>
    Public Sub GeneratePreview(modelType As ModelTypes, modelSides As List(Of ModelSide), hardCover As Boolean)
        ' The grid starts at the canvas origin; saved settings, if present, move it further down.
        Canvas.SetLeft(ResizingGrid, 0)
        Canvas.SetTop(ResizingGrid, 0)

        ' For a 300 by 200 grid this clips MainArea to a 290 by 190 rectangle starting at (5,5).
        Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
        MainArea.Clip = rectGeo

        WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen
        _fileManager = New FileManager
        f_modelType = modelType
        f_modelSides = modelSides
        f_hardCover = hardCover
        ' The drag handlers add deltas to GridLeft and GridTop instead of reading Canvas.GetLeft
        ' and GetTop, so these must always equal the grid's canvas offsets.
        GridLeft = 0
        GridTop = 0
        ' If modelType matches no case below, this plain Model3dViewModel is the one that gets
        ' filled.
        Dim newModelView As New Model3dViewModel
        Select Case modelType
            Case ModelTypes.Box
                newModelView = New BoxViewModel
                ' Box alone gets starting rotations and camera angles; the other types keep
                ' whatever their constructors set.
                TryCast(newModelView, BoxViewModel).StartXCameraRotating = -30
                TryCast(newModelView, BoxViewModel).StartYCameraRotating = 12
                ' The camera angles are written while LivePreview is True. If it was False, it is
                ' switched on only for the assignment and then off again, so the flag ends as it
                ' began.
                If Not newModelView.LivePreview Then
                    newModelView.LivePreview = True
                    newModelView.XAngleCamera = -30
                    newModelView.YAngleCamera = 12
                    newModelView.LivePreview = False
                Else
                    newModelView.XAngleCamera = -30
                    newModelView.YAngleCamera = 12
                End If
            Case ModelTypes.BubbleWrap
                ' BubbleWrap reuses the box model, built with the True constructor argument and
                ' without the box's camera angles.
                newModelView = New BoxViewModel(True)
            Case ModelTypes.Book
                If hardCover Then
                    newModelView = New BookViewModel()
                Else
                    newModelView = New PaperBookViewModel()
                End If
            Case ModelTypes.Magazine
                newModelView = New MagazineViewModel
            Case ModelTypes.CDCover
                newModelView = New CDCoverViewModel
            Case ModelTypes.CD
                newModelView = New CDViewModel
            Case ModelTypes.MemberCard
                newModelView = New MemberCardViewModel
            Case ModelTypes.Report
                If hardCover Then
                    newModelView = New ReportViewModel()
                Else
                    newModelView = New PaperReportViewModel
                End If
            Case ModelTypes.DvdCase
                newModelView = New DVDCaseViewModel
            Case ModelTypes.CdAndDvdCase
                newModelView = New CDAndDVDCaseViewModel
            Case ModelTypes.ThinBook
                newModelView = New ThinBookViewModel
            Case ModelTypes.WideBox
                newModelView = New WideBoxViewModel
            Case ModelTypes.BooksInBox
                newModelView = New BooksInBoxViewModel
                ' The division is floating point. With 11 sides, 11 / 2 - 1.5 gives 4; with an
                ' even count such as 10, the result 3.5 is then converted to BooksCount's type.
                TryCast(newModelView, BooksInBoxViewModel).BooksCount = modelSides.Count / 2 - 1.5
        End Select

        For Each singleSide In modelSides
            ' ImageSourseUpdate runs before Preview3DImageSource is read here and again after the
            ' face is assigned at the end of the loop body.
            singleSide.ImageSourseUpdate()
            Dim imageBrush3D As DiffuseMaterial = Nothing
            ' A side with no image leaves imageBrush3D as Nothing, and that Nothing is still
            ' assigned to its face below.
            If Not singleSide.Preview3DImageSource Is Nothing Then
                imageBrush3D = New DiffuseMaterial
                ' DataContext is set inside the loop, so it stays unset by this method when no
                ' side has an image.
                DataContext = previewViewModel
                imageBrush3D.Brush = New ImageBrush With {.ImageSource = singleSide.Preview3DImageSource}
            End If
            ' A side named Torus requires the model to be a ReportViewModel or a
            ' PaperReportViewModel, the two report types chosen above.
            If singleSide.SideName = "Torus" Then
                If TypeOf newModelView Is ReportViewModel Then
                    TryCast(newModelView, ReportViewModel).TorusCoor = singleSide.TorusColor
                Else
                    TryCast(newModelView, PaperReportViewModel).TorusCoor = singleSide.TorusColor
                End If
            End If
            ' The Box and Book side types apply only to BooksInBoxViewModel; each such case writes
            ' to a member of the TryCast result.
            Select Case singleSide.SideType
                Case SideTypes.Front
                    newModelView.Front = imageBrush3D
                    ' The four edge colours are sampled from the front image: top centre (row 1),
                    ' bottom centre (last row), right edge middle for the spine, and left edge
                    ' middle for the second spine colour. The front side must therefore have an
                    ' image. The points follow the image's size, the side's canvas as last resized.
                    newModelView.TopColor = GetPixelColor(singleSide.Preview3DImageSource, New Point(singleSide.Preview3DImageSource.Width / 2, 1))
                    ' For a 200 by 300 image the samples are (100,1), (100,299), (199,150) and
                    ' (1,150). GetPixelColor uses them as pixel indices, so they line up with
                    ' pixels when the image is at 96 DPI.
                    newModelView.BottomColor = GetPixelColor(singleSide.Preview3DImageSource, New Point(singleSide.Preview3DImageSource.Width / 2, singleSide.Preview3DImageSource.Height - 1))
                    newModelView.SpineColor = GetPixelColor(singleSide.Preview3DImageSource, New Point(singleSide.Preview3DImageSource.Width - 1, singleSide.Preview3DImageSource.Height / 2))
                    newModelView.SpineSecondColor = GetPixelColor(singleSide.Preview3DImageSource, New Point(1, singleSide.Preview3DImageSource.Height / 2))
                    ' The front image is also kept whole on the model, apart from its brush.
                    newModelView.FrontImage = singleSide.Preview3DImageSource
                Case SideTypes.Spine
                    newModelView.Spine = imageBrush3D
                Case SideTypes.Top
                    newModelView.Top = imageBrush3D
                Case SideTypes.Back
                    newModelView.Back = imageBrush3D
                Case SideTypes.BoxSide
                    TryCast(newModelView, BooksInBoxViewModel).BoxSide = imageBrush3D
                Case SideTypes.BoxTop
                    TryCast(newModelView, BooksInBoxViewModel).BoxTop = imageBrush3D
                Case SideTypes.BoxBack
                    TryCast(newModelView, BooksInBoxViewModel).BoxBack = imageBrush3D
                Case SideTypes.Book1Front
                    TryCast(newModelView, BooksInBoxViewModel).Book1Front = imageBrush3D
                Case SideTypes.Book1Spine
                    TryCast(newModelView, BooksInBoxViewModel).Book1Spine = imageBrush3D
                Case SideTypes.Book2Front
                    TryCast(newModelView, BooksInBoxViewModel).Book2Front = imageBrush3D
                Case SideTypes.Book2Spine
                    TryCast(newModelView, BooksInBoxViewModel).Book2Spine = imageBrush3D
                Case SideTypes.Book3Front
                    TryCast(newModelView, BooksInBoxViewModel).Book3Front = imageBrush3D
                Case SideTypes.Book3Spine
                    TryCast(newModelView, BooksInBoxViewModel).Book3Spine = imageBrush3D
                Case SideTypes.Book4Front
                    TryCast(newModelView, BooksInBoxViewModel).Book4Front = imageBrush3D
                Case SideTypes.Book4Spine
                    TryCast(newModelView, BooksInBoxViewModel).Book4Spine = imageBrush3D
            End Select
            singleSide.ImageSourseUpdate()
        Next
        ' CurrentModelView and previewViewModel.CurrentModel3D refer to the same object from here
        ' on; the Change methods update both together.
        CurrentModelView = newModelView
        newModelView.IsHard = hardCover
        previewViewModel.CurrentModel3D = newModelView
        ' The enum name becomes the title, and btnPrint_Click uses it as the print job
        ' description.
        previewViewModel.CurrentModelTitel = modelType.ToString
        ' When saved settings exist, the new model's book count is copied into them first and the
        ' settings are then passed to AddModelProperty. The grid's size and offsets are restored
        ' and mirrored into GridLeft and GridTop, and the clip is rebuilt to fit the restored
        ' size.
        If Not previewViewModel.CurrentModelSettings Is Nothing Then
            previewViewModel.CurrentModelSettings.BooksCount = newModelView.BooksCount
            newModelView.AddModelProperty(previewViewModel.CurrentModelSettings)
            ResizingGrid.Width = previewViewModel.CurrentModelSettings.Size.X
            ResizingGrid.Height = previewViewModel.CurrentModelSettings.Size.Y
            Canvas.SetTop(ResizingGrid, previewViewModel.CurrentModelSettings.Location.Y)
            Canvas.SetLeft(ResizingGrid, previewViewModel.CurrentModelSettings.Location.X)
            GridLeft = previewViewModel.CurrentModelSettings.Location.X
            GridTop = previewViewModel.CurrentModelSettings.Location.Y
            rectGeo = New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
            MainArea.Clip = rectGeo
        End If
        ' The footer is bound to the status bar object present now; assigning StatusBarView later
        ' does not rebind it.
        FooterStatusBar.DataContext = StatusBarView
    End Sub
    ''' <summary>
    ''' GridTop and GridLeft mirror Canvas.Top and Canvas.Left of ResizingGrid; every handler that
    ''' moves the grid updates both together.
    ''' </summary>
    Public Property GridTop As Double
    Public Property GridLeft As Double
    Public Property CurrentModelView As Model3dViewModel

    Public Property StatusBarView() As StatusBarViewModel
        Get
            Return statusBarViewModel
        End Get
        Set(ByVal value As StatusBarViewModel)
            statusBarViewModel = value
        End Set
    End Property

    ''' <summary>
    ''' Crops a 1 by 1 region at the rounded point and copies its four bytes with a stride of 4. The
    ''' bytes are read as blue, green, red and alpha, which assumes a 32-bit BGRA layout. The image
    ''' must be a BitmapSource and the point must lie inside its pixel bounds. Math.Round rounds
    ''' halves to even, so 150.5 picks column 150 and 151.5 picks column 152.
    ''' </summary>
    Private Function GetPixelColor(imageSourse As ImageSource, point As Point) As System.Windows.Media.Color
        Dim bitmapImage = TryCast(imageSourse, BitmapSource)

        Dim width = bitmapImage.PixelWidth
        Dim height = bitmapImage.PixelHeight

        Dim cb = New CroppedBitmap(bitmapImage, New Int32Rect(CInt(Math.Round(point.X)), CInt(Math.Round(point.Y)), 1, 1))
        Dim pixels = New Byte(3) {}
        cb.CopyPixels(pixels, 4, 0)
        Return System.Windows.Media.Color.FromArgb(pixels(3), pixels(2), pixels(1), pixels(0))

    End Function

    ''' <summary>
    ''' At scale 6 the bitmap is rendered at 576 DPI. A 400 by 300 MainArea gives 2406 by 1806
    ''' pixels, which is still about 401 by 301 device-independent units. Printing with Stretch.None
    ''' therefore keeps the on-screen size at a higher resolution.
    ''' </summary>
    Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim dialog As New PrintDialog()
        If dialog.ShowDialog() = True Then
            Dim scale As Double = 6
            Dim bitmap = New RenderTargetBitmap(CInt(Math.Truncate(scale * (MainArea.ActualWidth + 1))), _
                                                CInt(Math.Truncate(scale * (MainArea.ActualHeight + 1))), _
                                                scale * 96, scale * 96, _
                                                PixelFormats.[Default])

            bitmap.Render(MainArea)

            Dim img = New Image
            img.Source = bitmap
            img.Stretch = Stretch.None
            ' The Image is not in any visual tree, so it must be measured and arranged here, or
            ' PrintVisual would get an element with no size.
            img.Measure(New Size(dialog.PrintableAreaWidth, dialog.PrintableAreaHeight))
            Dim sz = img.DesiredSize
            img.Arrange(New Rect(New Point(), sz))

            ' Any exception from PrintVisual ends the print with no further action.
            Try
                dialog.PrintVisual(img, previewViewModel.CurrentModelTitel)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' NaN = NaN is False in Visual Basic, so Equals is used to detect an Auto size. The element's
    ''' DesiredSize then becomes its fixed size, so the handlers' arithmetic never works on NaN.
    ''' </summary>
    Protected Sub EnforceSize(fieldElement As FrameworkElement)
        If fieldElement.Width.Equals(Double.NaN) Then
            fieldElement.Width = fieldElement.DesiredSize.Width
        End If
        If fieldElement.Height.Equals(Double.NaN) Then
            fieldElement.Height = fieldElement.DesiredSize.Height
        End If
    End Sub

    Private Sub thmbLeftTopCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            Dim newWidth As Double = Math.Max(ResizingGrid.Width - e.HorizontalChange, thumb.DesiredSize.Width)
            Dim newHeight As Double = Math.Max(ResizingGrid.Height - e.VerticalChange, thumb.DesiredSize.Height)
            ' All four checks must pass together, so a drag past the left or top border is
            ' rejected on both axes. Example: a 300 by 200 grid at (20,30), dragged by (-10,+5),
            ' moves to (10,35) and becomes 310 by 195.
            If GridLeft + e.HorizontalChange >= 0 And (GridTop + e.VerticalChange >= 0) And newWidth > 10 And newHeight > 10 Then
                GridLeft += e.HorizontalChange
                GridTop += e.VerticalChange
                Canvas.SetLeft(ResizingGrid, GridLeft)
                Canvas.SetTop(ResizingGrid, GridTop)
                ResizingGrid.Width = newWidth
                ResizingGrid.Height = newHeight
            End If

            ' Every resize handler rebuilds the clip in MainArea's own coordinates, inset 5 on each
            ' side so that the 5-wide thumb strips are left out; hence width and height minus 10.
            Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
            MainArea.Clip = rectGeo
        End If
    End Sub

    Private Sub thmbRightTopCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            ' Dragging a right edge grows the width with HorizontalChange. The right edge may
            ' reach at most 540, and the width must stay above 10.
            If GridLeft + Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width) <= 540 And Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width) > 10 Then
                ResizingGrid.Width = Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width)
            End If
            ' Dragging the top edge moves the top by VerticalChange and shrinks the height by the
            ' same amount, so the bottom edge stays put. The width and height are checked
            ' separately, so one axis may change while the other is rejected.
            If GridTop + e.VerticalChange >= 0 And Math.Max(ResizingGrid.Height - e.VerticalChange, thumb.DesiredSize.Height) > 10 Then
                GridTop += e.VerticalChange
                Canvas.SetTop(ResizingGrid, GridTop)
                ResizingGrid.Height = Math.Max(ResizingGrid.Height - e.VerticalChange, thumb.DesiredSize.Height)
            End If
            Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
            MainArea.Clip = rectGeo
        End If
    End Sub

    ''' <summary>
    ''' Only the width changes, so the clip is rebuilt only when the new width is accepted.
    ''' </summary>
    Private Sub thmbRightMiddleCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            If GridLeft + Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width) <= 540 And Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width) > 10 Then
                ResizingGrid.Width = Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width)
                Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
                MainArea.Clip = rectGeo
            End If
        End If
    End Sub

    Private Sub thmbLeftBottomCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            ' Dragging a left edge moves the left by HorizontalChange and shrinks the width by the
            ' same amount, so the right edge stays in place.
            If GridLeft + e.HorizontalChange >= 0 And Math.Max(ResizingGrid.Width - e.HorizontalChange, thumb.DesiredSize.Width) > 10 Then
                GridLeft += e.HorizontalChange
                Canvas.SetLeft(ResizingGrid, GridLeft)
                ResizingGrid.Width = Math.Max(ResizingGrid.Width - e.HorizontalChange, thumb.DesiredSize.Width)
            End If
            ' The bottom edge, GridTop plus the new height, may reach at most 550. With GridTop
            ' 100 and height 440, a downward drag of 20 would reach 560 and is rejected.
            If GridTop + Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height) <= 550 And Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height) > 10 Then
                ResizingGrid.Height = Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height)
            End If
            Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
            MainArea.Clip = rectGeo
        End If
    End Sub

    ''' <summary>
    ''' Only the bottom edge moves; the top offset stays and the height grows with VerticalChange
    ''' under the same 550 limit.
    ''' </summary>
    Private Sub thmbCenterBottomCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            If GridTop + Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height) <= 550 And Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height) > 10 Then
                ResizingGrid.Height = Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height)
            End If
            Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
            MainArea.Clip = rectGeo
        End If
    End Sub

    ''' <summary>
    ''' Only the top edge moves, with GridTop and the height changing in opposite directions.
    ''' </summary>
    Private Sub thmbCenterTopCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            If GridTop + e.VerticalChange >= 0 And Math.Max(ResizingGrid.Height - e.VerticalChange, thumb.DesiredSize.Height) > 10 Then
                GridTop += e.VerticalChange
                Canvas.SetTop(ResizingGrid, GridTop)
                ResizingGrid.Height = Math.Max(ResizingGrid.Height - e.VerticalChange, thumb.DesiredSize.Height)
                Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
                MainArea.Clip = rectGeo
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only the left edge moves; the width shrinks by HorizontalChange as GridLeft grows, which
    ''' keeps the right edge fixed.
    ''' </summary>
    Private Sub thmbLeftMiddleCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            If GridLeft + e.HorizontalChange >= 0 And Math.Max(ResizingGrid.Width - e.HorizontalChange, thumb.DesiredSize.Width) > 10 Then
                GridLeft += e.HorizontalChange
                Canvas.SetLeft(ResizingGrid, GridLeft)
                ResizingGrid.Width = Math.Max(ResizingGrid.Width - e.HorizontalChange, thumb.DesiredSize.Width)
                Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
                MainArea.Clip = rectGeo
            End If
        End If
    End Sub

    ''' <summary>
    ''' The right and bottom edges are bounded separately by 540 and 550, and the canvas offsets
    ''' never change here.
    ''' </summary>
    Private Sub thmbRightBottomCorner_DragDelta(sender As Object, e As System.Windows.Controls.Primitives.DragDeltaEventArgs)
        Dim thumb As Thumb = TryCast(sender, Thumb)

        ' Only act if we have an element and thumb
        If Not ResizingGrid Is Nothing AndAlso Not thumb Is Nothing Then
            ' Ensure that the width and height have values
            EnforceSize(ResizingGrid)

            ' Determine new width and height
            If GridLeft + Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width) <= 540 And Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width) > 10 Then
                ResizingGrid.Width = Math.Max(ResizingGrid.Width + e.HorizontalChange, thumb.DesiredSize.Width)
            End If
            If GridTop + Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height) <= 550 And Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height) > 10 Then
                ResizingGrid.Height = Math.Max(e.VerticalChange + ResizingGrid.Height, thumb.DesiredSize.Height)
            End If
            Dim rectGeo As New RectangleGeometry(New Rect(New Point(5, 5), New Size(ResizingGrid.Width - 10, ResizingGrid.Height - 10)))
            MainArea.Clip = rectGeo
        End If
    End Sub

    ''' <summary>
    ''' Reads previewViewModel.CurrentModel3D, so GeneratePreview must have run before any mouse
    ''' handler fires. The angles are rounded to 4 decimals for display.
    ''' </summary>
    Private Sub UpdateStatusBaRAngles()
        StatusBarView.AngleX = Math.Round(previewViewModel.CurrentModel3D.XAngleModel, 4)
        StatusBarView.AngleY = Math.Round(previewViewModel.CurrentModel3D.YAngleModel, 4)
        StatusBarView.AngleZ = Math.Round(previewViewModel.CurrentModel3D.ZAngleModel, 4)
    End Sub

    Private Sub ResizingGrid_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        ' The position is relative to ResizingGrid, so it includes the 5-wide border strip that
        ' lies outside the clip.
        Dim Position As Point = e.GetPosition(ResizingGrid)
        StatusBarView.X = Position.X
        StatusBarView.Y = Position.Y
        UpdateStatusBaRAngles()
    End Sub

    Private Sub Thumb_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs)
        ' The sender must be a Thumb. The names must match the thumbs' declared names; any other
        ' name leaves the cursor unchanged.
        Dim thumbName As String = (TryCast(sender, Thumb)).Name
        If thumbName = "thmbLeftTopCorner" Then
            Cursor = Cursors.SizeNWSE
        ElseIf thumbName = "thmbCenterTopCorner" Then
            Cursor = Cursors.SizeNS
        ElseIf thumbName = "thmbRightTopCorner" Then
            Cursor = Cursors.SizeNESW
        ElseIf thumbName = "thmbLeftMiddleCorner" Then
            Cursor = Cursors.SizeWE
        ElseIf thumbName = "thmbRightMiddleCorner" Then
            Cursor = Cursors.SizeWE
        ElseIf thumbName = "thmbLeftBottomCorner" Then
            Cursor = Cursors.SizeNESW
        ElseIf thumbName = "thmbCenterBottomCorner" Then
            Cursor = Cursors.SizeNS
        ElseIf thumbName = "thmbRightBottomCorner" Then
            Cursor = Cursors.SizeNWSE
        End If
    End Sub

    Private Sub Thumb_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs)
        Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' The angles are refreshed on release and during movement over the panel, so the status bar
    ''' follows the model as it is rotated.
    ''' </summary>
    Private Sub StackPanel_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        UpdateStatusBaRAngles()
    End Sub

    Private Sub StackPanel_MouseMove(sender As Object, e As System.Windows.Input.MouseEventArgs)
        UpdateStatusBaRAngles()
    End Sub

    Public Function GetBackground() As System.Windows.Media.Color
        ' Needs CurrentModelView, so it is valid only after GeneratePreview.
        Return CurrentModelView.BackgroundColor
    End Function

    Public Function GetQuality() As Integer
        ' Shows the quality dialog modally and returns its Quality value after it closes, however
        ' it was closed.
        Dim imgQuality As New SelectImageQuality
        imgQuality.ShowDialog()
        Return imgQuality.Quality
    End Function

    Private Sub btnSaveImage_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        ' Passes the whole window, so the file manager works on this window's current state.
        _fileManager.Save3DImage(Me)
    End Sub

    Private Sub Window_ContentRendered(sender As Object, e As System.EventArgs)
        Cursor = Cursors.Arrow
    End Sub

    Private Sub Window_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Combinable models get a snapshot taken with a white background, and the original colour
        ' is restored right after. Settings are saved whether or not a snapshot is taken.
        If CurrentModelView.AllowCombine Then
            Dim savedBackgroundcolor = CurrentModelView.BackgroundColor
            CurrentModelView.BackgroundColor = Colors.White
            CurrentModelView.PreviewImage = _fileManager.ToBitmap(MainArea, Colors.Transparent, New Point(0.75, 1))
            CurrentModelView.BackgroundColor = savedBackgroundcolor
        End If
        ' EnforceSize runs first so the grid has a fixed size. The stored size comes from
        ' ActualWidth and ActualHeight and the location from the canvas offsets, which are the
        ' values GeneratePreview restores next time.
        EnforceSize(ResizingGrid)
        CurrentModelView.Size = New Point(ResizingGrid.ActualWidth, ResizingGrid.ActualHeight)
        CurrentModelView.Location = New Point(Canvas.GetLeft(ResizingGrid), Canvas.GetTop(ResizingGrid))
        previewViewModel.AddModelSettings()
    End Sub

    ''' <summary>
    ''' The current model must be a PaperBookViewModel when bended is True and a
    ''' PaperBendedBookViewModel when it is False; otherwise DirectCast throws. The old model's
    ''' LivePreview is turned off before it is passed to the new model's constructor.
    ''' </summary>
    Public Sub ChangePaperBook(ByVal bended As Boolean)
        previewViewModel.CurrentModel3D.LivePreview = False
        Dim newModel As Model3dViewModel
        If bended Then
            newModel = New PaperBendedBookViewModel(DirectCast(previewViewModel.CurrentModel3D, PaperBookViewModel))
        Else
            newModel = New PaperBookViewModel(DirectCast(previewViewModel.CurrentModel3D, PaperBendedBookViewModel))
        End If
        previewViewModel.CurrentModel3D = newModel
        CurrentModelView = newModel
    End Sub
    ''' <summary>
    ''' The same swap for reports: DirectCast requires a PaperReportViewModel when bending and a
    ''' PaperBendedReportViewModel when flattening.
    ''' </summary>
    Public Sub ChangePaperReport(ByVal bended As Boolean)
        previewViewModel.CurrentModel3D.LivePreview = False
        Dim newModel As Model3dViewModel
        If bended Then
            newModel = New PaperBendedReportViewModel(DirectCast(previewViewModel.CurrentModel3D, PaperReportViewModel))
        Else
            newModel = New PaperReportViewModel(DirectCast(previewViewModel.CurrentModel3D, PaperBendedReportViewModel))
        End If
        previewViewModel.CurrentModel3D = newModel
        CurrentModelView = newModel
    End Sub
    ''' <summary>
    ''' The same swap for thin books: the current model must be a ThinBookViewModel to bend and a
    ''' BendedThinBookViewModel to flatten, and both references are replaced.
    ''' </summary>
    Public Sub ChangeThinBook(ByVal bended As Boolean)
        previewViewModel.CurrentModel3D.LivePreview = False
        Dim newModel As Model3dViewModel
        If bended Then
            newModel = New BendedThinBookViewModel(DirectCast(previewViewModel.CurrentModel3D, ThinBookViewModel))
        Else
            newModel = New ThinBookViewModel(DirectCast(previewViewModel.CurrentModel3D, BendedThinBookViewModel))
        End If
        previewViewModel.CurrentModel3D = newModel
        CurrentModelView = newModel
    End Sub

End Class
