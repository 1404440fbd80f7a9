' Saves and opens SELBETIX projects and exports images of the main window, its editor windows and
' the preview and combine windows. A project save builds a folder tree. Each editor window gets a
' folder with Opacity.txt, and each layer gets its own folder holding the canvas XML, background
' files, Images.xml and one PNG per image. CreateZip then zips each folder into a ".selbetix"
' archive and deletes the folder, working from the innermost level outward. Opening runs the other
' way: ExtractZip unpacks one level next to its archive, OpenModelByPath reads model.txt and
' ModelSettings.xml and builds the windows, and OpenZip rebuilds each window's layers, putting
' images back at their saved stacking positions. SaveFileAs hands the save to a new thread, which
' passes it back through the dispatcher, so the writing itself runs on the UI thread while the
' loader overlay is shown.
Imports System.IO
Imports System.IO.IsolatedStorage
Imports System.Threading
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Collections.ObjectModel
Imports DrawToolsLib
Imports Ionic.Zip
Imports SELBETIX.Core
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.ViewModels.PreviewModel
Imports SELBETIX.Core.Windows
Imports SELBETIX.View.Controls.Layers
Imports SELBETIX.View.Controls.EditorWindows
Imports SELBETIX.View.Controls.AdditionalShapes
Imports SELBETIX.Core.AdditionalShapes.Shapes
Imports SELBETIX.Core.AdditionalShapes.Properties

''' <summary>
''' One instance holds the folder shared by every file dialog, the save item passed between threads,
''' and the culture used to write and read image coordinates.
''' </summary>
Public Class FileManager
    Dim m_FileName As String
    ''' <summary>
    ''' Backing field for InitialDirectory. While it is empty or Nothing, every dialog opens in the
    ''' template directory from SettingsManager.
    ''' </summary>
    Dim f_InitialDirectory As String
    ''' <summary>
    ''' Fixes "." as the decimal separator. Coordinates written by SaveImagesXml and parsed with
    ''' this culture in OpenZip therefore round-trip whatever the machine's regional settings are.
    ''' </summary>
    Dim cultureInfo As New System.Globalization.CultureInfo("en-US")
    ''' <summary>
    ''' Raised by HideLoader once a threaded save has finished and the overlay is gone. The sender
    ''' is always Nothing.
    ''' </summary>
    Public Event HideLoderAfterSave As EventHandler
    ''' <summary>
    ''' Written by ThreadedMethod on the worker thread and read on the UI thread by
    ''' MethodThatMustRunOnTheUIThread and HideLoader. It is a single field, so a save started
    ''' before the previous one reaches the dispatcher replaces the item.
    ''' </summary>
    Dim CurrentSaveItem As New SavedItem

    ''' <summary>
    ''' Passes the current model path, so a project that already has a path is written again without
    ''' a dialog. A model with an empty path goes on to the Save As dialog. visual must be a
    ''' MainWindow, and the Boolean from SaveFileAs is dropped.
    ''' </summary>
    Public Sub SaveFile(ByVal visual As FrameworkElement, ByVal modelSettings As ModelSettingsProperty)
        SaveFileAs(visual, TryCast(visual, MainWindow).CurrentModel.ModelPath, modelSettings)
    End Sub

    ''' <summary>
    ''' Reached only through Dispatcher.Invoke from ThreadedMethod. It writes the file described by
    ''' CurrentSaveItem and then hides the overlay through the dispatcher as well.
    ''' </summary>
    Private Sub MethodThatMustRunOnTheUIThread()
        SaveFileSub(CurrentSaveItem.FilePath, CurrentSaveItem.MainWindowP, CurrentSaveItem.ModelSettings)
        System.Windows.Application.Current.Dispatcher.Invoke(New Action(AddressOf HideLoader))
    End Sub

    ''' <summary>
    ''' Undoes ShowLoader on the window stored in CurrentSaveItem, so it works only after
    ''' ThreadedMethod has stored an item. The event is raised after the controls are restored.
    ''' </summary>
    Public Sub HideLoader()
        CurrentSaveItem.MainWindowP.Wait.Visibility = System.Windows.Visibility.Collapsed
        CurrentSaveItem.MainWindowP.DisablGrid.Visibility = System.Windows.Visibility.Collapsed
        CurrentSaveItem.MainWindowP.rMenu.IsEnabled = True
        RaiseEvent HideLoderAfterSave(Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Shows the wait overlay and the disabling grid and turns off rMenu until HideLoader undoes
    ''' all three.
    ''' </summary>
    Public Sub ShowLoader(ByVal main As MainWindow)
        main.Wait.Visibility = System.Windows.Visibility.Visible
        main.DisablGrid.Visibility = System.Windows.Visibility.Visible
        main.rMenu.IsEnabled = False
    End Sub

    ''' <summary>
    ''' Thread start routine. The SavedItem arrives through Thread.Start. This thread touches no WPF
    ''' element itself: it stores the item and blocks on Dispatcher.Invoke until the UI thread has
    ''' written the file.
    ''' </summary>
    Private Sub ThreadedMethod(ByVal item As SavedItem)
        For index = 0 To 10000000
        Next
        ' Kept in the shared field because the dispatcher action takes no arguments.
        CurrentSaveItem = item
        System.Windows.Application.Current.Dispatcher.Invoke(New Action(AddressOf MethodThatMustRunOnTheUIThread))

    End Sub

    ''' <summary>
    ''' With a non-empty filePath, saves there without asking. Otherwise it shows a dialog, and the
    ''' extension of the chosen name later picks the writer in SaveFileSub. It returns True as soon
    ''' as the save thread has started, not when the file has been written, and False only when the
    ''' dialog is cancelled. visual must be a MainWindow, because CType throws for any other type.
    ''' </summary>
    Public Function SaveFileAs(ByVal visual As FrameworkElement, ByVal filePath As String, ByVal modelSettings As ModelSettingsProperty) As Boolean

        Dim dlg As New System.Windows.Forms.SaveFileDialog
        ' Six description/pattern pairs. FilterIndex is 1-based, so index 1 preselects the project
        ' format.
        dlg.Filter = "SELBETIX Project (*.selbetix)|*.selbetix|Png Format (*.png)|*.png|Jpg Format (*.jpg)|*.jpg|Bmp Format (*.bmp)|*.bmp|Gif Format (*.gif)|*.gif|Tiff Format (*.tiff)|*.tiff"
        dlg.FilterIndex = 1
        ' Puts the process's current directory back after the dialog closes, so browsing in it
        ' does not change relative paths elsewhere.
        dlg.RestoreDirectory = True

        Dim LoadModel As Boolean
        LoadModel = True
        ' The known-path branch is taken from SaveFile once the model has been saved before.
        If Not String.IsNullOrEmpty(filePath) Then
            ' The wait cursor covers only the start of the thread. The overlay from ShowLoader
            ' stays until HideLoader runs.
            Mouse.SetCursor(Cursors.Wait)
            ShowLoader(TryCast(visual, MainWindow))
            Dim tr As New Thread(AddressOf ThreadedMethod)
            tr.Start(New SavedItem(filePath, CType(visual, MainWindow), modelSettings))
            Mouse.SetCursor(Cursors.Arrow)
            Return True

        Else
            ' Starts in the folder of the last saved or opened file, or in the template directory
            ' before any file has been handled.
            If String.IsNullOrEmpty(Me.InitialDirectory) Then
                dlg.InitialDirectory = SettingsManager.Instance.GetTemplateDir
            Else
                dlg.InitialDirectory = Me.InitialDirectory
            End If
            If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then

                filePath = dlg.FileName
                Mouse.SetCursor(Cursors.Wait)
                ShowLoader(TryCast(visual, MainWindow))
                Dim tr As New Thread(AddressOf ThreadedMethod)
                tr.Start(New SavedItem(filePath, CType(visual, MainWindow), modelSettings))
                LoadModel = False
                Mouse.SetCursor(Cursors.Arrow)
                Return True


            Else
                LoadModel = False
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Remembers the target's folder for the next dialog, then picks a writer from the text after
    ''' the last ".". The match is case-sensitive, so "Cover.PNG" or an unlisted extension writes
    ''' nothing. filepath must contain "\", because LastIndexOf returns -1 otherwise and
    ''' Substring(0, -1) throws.
    ''' </summary>
    Public Sub SaveFileSub(ByVal filepath As String, ByVal visual As FrameworkElement, ByVal modelSettings As ModelSettingsProperty)
        InitialDirectory = filepath.Substring(0, filepath.LastIndexOf("\"))

        ' The length Length-1-lastDot takes everything after the dot. For "x.png" (length 5, dot
        ' at 1), this gives start 2, length 3 and "png".
        Select Case filepath.Substring(filepath.LastIndexOf(".") + 1, filepath.Length - 1 - filepath.LastIndexOf("."))
            Case "selbetix"
                SaveToPrt(visual, filepath, modelSettings)
            ' The dialog in SaveFileAs offers no XML entry, so this case is reached by a passed
            ' path or a typed name ending in ".xml".
            Case "xml"
                SaveToXml(visual, filepath)
            Case "png"
                SaveToPng(visual, filepath)
            Case "jpg"
                SaveToJpg(visual, filepath)
            Case "bmp"
                SaveToBmp(visual, filepath)
            Case "gif"
                SaveToGif(visual, filepath)
            Case "tiff"
                SaveToTiff(visual, filepath)

        End Select
    End Sub

    ''' <summary>
    ''' Exports a PreviewWindow, or any other visual treated as a CombineWindow, to an image file
    ''' chosen in a dialog. The extension picks the encoder: PNG and GIF take the window's
    ''' background color, while JPG, BMP and TIFF get white. The combine branch returns True and
    ''' clears IsChanged. The preview branch reaches End Function and so returns the default False,
    ''' as does a cancelled dialog.
    ''' </summary>
    Public Function Save3DImage(ByVal visual As FrameworkElement) As Boolean
        Dim filePath As String

        Dim dlg As New System.Windows.Forms.SaveFileDialog
        dlg.Filter = "Png Format (*.png)|*.png|Jpg Format (*.jpg)|*.jpg|Bmp Format (*.bmp)|*.bmp|Gif Format (*.gif)|*.gif|Tiff Format (*.tiff)|*.tiff"
        dlg.FilterIndex = 1
        dlg.RestoreDirectory = True
        Dim LoadModel As Boolean
        LoadModel = True
        If String.IsNullOrEmpty(Me.InitialDirectory) Then
            dlg.InitialDirectory = SettingsManager.Instance.GetTemplateDir
        Else
            dlg.InitialDirectory = Me.InitialDirectory
        End If
        If dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then

            filePath = dlg.FileName

            ' Stored before anything is written, so the next dialog opens here even if the write
            ' fails.
            Me.InitialDirectory = filePath.Substring(0, filePath.LastIndexOf("\"))
            Dim tempColor As Color
            Dim m_Encoder As BitmapEncoder
            ' Same extension rule as in SaveFileSub: the case-sensitive text after the last ".".
            Dim tmp As String =
                filePath.Substring(filePath.LastIndexOf(".") + 1, filePath.Length - 1 - filePath.LastIndexOf("."))
            ' These defaults stay when no case matches, for example "jpeg" or "PNG". In that case
            ' PNG data is written under whatever name was given.
            tempColor = Colors.Transparent
            m_Encoder = New PngBitmapEncoder

            Select Case tmp
                Case "png"
                    m_Encoder = New PngBitmapEncoder
                    If TypeOf visual Is PreviewWindow Then
                        tempColor = (TryCast(visual, PreviewWindow).GetBackground)
                    Else
                        tempColor = (TryCast(visual, CombineWindow).GetBackground)
                    End If
                Case "jpg"
                    tempColor = Colors.White
                    Dim jpgEncoder As JpegBitmapEncoder = New JpegBitmapEncoder()
                    If TypeOf visual Is PreviewWindow Then
                        ' JpegBitmapEncoder accepts QualityLevel only from 1 to 100, so the window
                        ' must return a value in that range.
                        jpgEncoder.QualityLevel = (TryCast(visual, PreviewWindow)).GetQuality()
                    Else
                        jpgEncoder.QualityLevel = (TryCast(visual, CombineWindow)).GetQuality()
                    End If
                    m_Encoder = jpgEncoder
                Case "bmp"
                    m_Encoder = New BmpBitmapEncoder
                    tempColor = Colors.White
                Case "gif"
                    m_Encoder = New GifBitmapEncoder
                    If TypeOf visual Is PreviewWindow Then
                        tempColor = (TryCast(visual, PreviewWindow).GetBackground)
                    Else
                        tempColor = (TryCast(visual, CombineWindow).GetBackground)
                    End If
                Case "tiff"
                    m_Encoder = New TiffBitmapEncoder
                    tempColor = Colors.White
            End Select

            Mouse.SetCursor(Cursors.Wait)
            If TypeOf visual Is PreviewWindow Then
                ' The preview branch renders MainArea with the window's own background rather than
                ' tempColor, even for JPG, BMP and TIFF. It uses an X scale of 0.75, which
                ' ToBitmap applies only when the area is wider than 400.
                Dim BmSource = ToBitmap((TryCast(visual, PreviewWindow).MainArea), (TryCast(visual, PreviewWindow).GetBackground), New System.Windows.Point(0.75, 1))

                Dim bFrame As BitmapFrame = BitmapFrame.Create(BmSource)
                m_Encoder.Frames.Add(bFrame)

                Try
                    Using stream As FileStream = File.Create(filePath)
                        m_Encoder.Save(stream)
                    End Using
                Catch e As Exception
                    MessageBox.Show("Error occured when try to save a file.")
                End Try
            Else
                ' The combine branch renders defaultLayer with the color chosen above, at full
                ' scale, through the shared encoder helper.
                SaveUsingEncoder((TryCast(visual, CombineWindow).defaultLayer), filePath, m_Encoder, tempColor, New System.Windows.Point(1, 1))
                Mouse.SetCursor(Cursors.Arrow)
                TryCast(visual, CombineWindow).IsChanged = False

                Return True
            End If


            LoadModel = False
        Else
            LoadModel = False
            Return False
        End If
    End Function

#Region "Saving"
    ''' <summary>
    ''' Writes a whole project archive at filePath. It stages one nested archive per editor window,
    ''' the preview PNG, ModelSettings.xml and model.txt in a folder, then zips that folder. visual
    ''' must be a MainWindow.
    ''' </summary>
    Private Sub SaveToPrt(ByVal visual As FrameworkElement, ByVal filePath As String, ByVal modelSettings As ModelSettingsProperty)
        Dim TempFolderName As String = filePath.Substring(filePath.LastIndexOf("\") + 1, filePath.LastIndexOf(".") - 1 - filePath.LastIndexOf("\"))
        ' The project is staged in a folder named after the target without its extension.
        ' "C:\a\Cover.selbetix" is staged in "C:\a\Cover", which CreateZip zips into
        ' "C:\a\Cover.selbetix" and then deletes together with anything already in it.
        Dim di As DirectoryInfo = Directory.CreateDirectory(filePath.Substring(0, filePath.LastIndexOf(".")))

        ' Each editor window becomes a nested "<WindowName>.selbetix" archive. OpenModelByPath
        ' matches these archives back to windows by WindowName.
        For Each win As EditorWindow In TryCast(visual, MainWindow).ContentFrame.Children
            SaveToZip(win, String.Format("{0}\{1}.selbetix", di.FullName, win.WindowName), "selbetix")
        Next
        ' Directory.CreateDirectory keeps what an existing folder already holds. A flatten.png
        ' left from earlier is removed, so a model without a preview image does not carry a stale
        ' one.
        If File.Exists(di.FullName & "\flatten.png") Then
            My.Computer.FileSystem.DeleteFile(di.FullName & "\flatten.png")
        End If

        If modelSettings IsNot Nothing Then
            'create prewiev image
            If modelSettings.PreviewImage IsNot Nothing Then
                ' The preview is encoded as PNG. Errors while writing it are swallowed, and the
                ' save goes on without flatten.png.
                Dim bFrame As BitmapFrame = BitmapFrame.Create(modelSettings.PreviewImage)
                Dim m_Encoder As PngBitmapEncoder = New PngBitmapEncoder
                m_Encoder.Frames.Add(bFrame)

                Try
                    Using stream As FileStream = File.Create(di.FullName & "\flatten.png")
                        m_Encoder.Save(stream)
                    End Using
                Catch e As Exception
                End Try
            End If

            ' Every action is given LivePreview True on the live settings object before it is
            ' serialized, so the stored settings and the open model both keep that value.
            For Each action In modelSettings.ActionList
                action.LivePreview = True
            Next
            Dim path As String = di.FullName & "\ModelSettings.xml"
            ' IsChecked is a nullable Boolean and is assigned as it stands.
            modelSettings.IsHard = TryCast(visual, MainWindow).CurrentModelPanel.Hardcover.IsChecked
            Dim writer As New StreamWriter(path)
            ' Serializes by the runtime type, so a settings object of a derived type is written
            ' with its own members. OpenModelByPath reads it back as ModelSettingsProperty.
            Dim s As New XmlSerializer(modelSettings.GetType)

            s.Serialize(writer, modelSettings)
            writer.Close()

        End If

        ' The line order is the one OpenModelByPath reads back: model index, project path
        ' (read into projectPath), hardcover, book count, background color.
        Dim txtPath As String = di.FullName & "\model.txt"
        Dim sw As New StreamWriter(txtPath)
        sw.WriteLine(TryCast(visual, MainWindow).rcbModel.SelectedIndex.ToString)
        sw.WriteLine(filePath)
        sw.WriteLine(TryCast(visual, MainWindow).CurrentModelPanel.Hardcover.IsChecked.Value.ToString)
        sw.WriteLine(TryCast(visual, MainWindow).CurrentModelPanel.dudBooksCount.Value.ToString)
        ' Color.ToString gives the "#AARRGGBB" form, which ColorConverter.ConvertFromString parses
        ' back when the project is opened.
        sw.WriteLine(TryCast(visual, MainWindow).CurrentModelPanel.clpkrBackground.SelectedColor.ToString)
        sw.Close()
        ' ModelPath is set before zipping so the header and the recent list show the new path.
        ' The header looks like "Title - Cover.selbetix".
        TryCast(visual, MainWindow).CurrentModel.ModelPath = filePath
        If TryCast(visual, MainWindow).CurrentModel.ModelPath IsNot Nothing Then
            TryCast(visual, MainWindow).rMenu.Header = String.Concat(TryCast(visual, MainWindow).CurrentModel.ModelTitle, " - ", TryCast(visual, MainWindow).CurrentModel.ModelPath.Substring(TryCast(visual, MainWindow).CurrentModel.ModelPath.LastIndexOf("\") + 1))
            ' Only a path that has just been written through this method reaches the recent list
            ' from here.
            TryCast(TryCast(visual, MainWindow).DataContext, MainViewModel).AddToRecent(TryCast(visual, MainWindow).CurrentModel.ModelPath)
        End If


        ' Zips the staging folder into "<folder>.selbetix", which is filePath itself, and deletes
        ' the folder once the archive has been written.
        CreateZip(di.FullName, "selbetix")
        ' Changed flags are cleared only after the archive step, and not when it failed and
        ' kept the staging folder.
        If Directory.Exists(di.FullName) Then Return
        ' Every model side that has a window gets its changed flag cleared, including windows
        ' whose content did not change.
        For Each _modelSide As ModelSide In TryCast(visual, MainWindow).CurrentModel.ModelSides
            If _modelSide.WindowLink IsNot Nothing Then
                _modelSide.WindowLink.IsChanged = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one path per line to RecentFile.txt in isolated storage. FileMode.Create replaces the
    ''' earlier content. A Nothing list leaves the stored file untouched.
    ''' </summary>
    Public Sub SaveRecentFile(ByVal list As ObservableCollection(Of String))
        If list IsNot Nothing Then
            Dim store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForDomain()
            Dim stream As New IsolatedStorageFileStream("RecentFile.txt", FileMode.Create, FileAccess.ReadWrite, FileShare.Read)
            Dim writer As New StreamWriter(stream)
            For Each item In list
                writer.WriteLine(item)
            Next
            writer.Close()
        End If

    End Sub

    ''' <summary>
    ''' Reads RecentFile.txt back line by line, in the order SaveRecentFile wrote it. A missing file
    ''' or a read error is swallowed: the list returned holds whatever was read before the failure,
    ''' which is nothing when the file does not exist.
    ''' </summary>
    Public Function OpenRecentFile() As ObservableCollection(Of String)
        Dim list As New ObservableCollection(Of String)
        Dim store As IsolatedStorageFile = IsolatedStorageFile.GetUserStoreForDomain()
        Try
            Dim reader As StreamReader
            Dim stream As New IsolatedStorageFileStream("RecentFile.txt", FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            reader = New StreamReader(stream)
            While Not reader.EndOfStream
                list.Add(reader.ReadLine)
            End While
            reader.Close()
        Catch ex As Exception

        End Try
        Return list
    End Function

    ''' <summary>
    ''' Renders visual into a bitmap at 6.25 times 96 dpi, that is 600 dpi. The size comes from the
    ''' clip rectangle when there is one, otherwise from ActualWidth and ActualHeight. It falls back
    ''' to Width and Height when either is 0, as for an element that has not been laid out. Doubles
    ''' assigned to these Integers are rounded.
    ''' </summary>
    Function ToBitmap(ByVal visual As FrameworkElement, ByVal background As Color, ByVal BitmapScale As System.Windows.Point) As RenderTargetBitmap
        Dim width As Integer = visual.ActualWidth
        Dim height As Integer = visual.ActualHeight
        Dim clip As RectangleGeometry = visual.Clip
        If clip IsNot Nothing Then
            width = clip.Rect.Width
            height = clip.Rect.Height
        End If
        ' The element's Margin is changed on the element itself and is not restored after the
        ' call.
        visual.Margin = New System.Windows.Thickness(0, 0, 0, 0)
        If (width = 0) Or (height = 0) Then
            width = visual.Width
            height = visual.Height
        End If

        Dim scale As Double = 6.25
        ' Pixel size and dpi are scaled by the same factor, so the bitmap keeps the visual's
        ' device-independent size. A 400 by 300 visual gives 2500 by 1875 pixels at 600 dpi.
        Dim rtBitmap = New RenderTargetBitmap(CInt(scale * width), CInt(scale * height), scale * 96, scale * 96, PixelFormats.Default)


        Dim vb As New VisualBrush(visual)
        Dim dVisual As DrawingVisual = New DrawingVisual()

        Using dContext As DrawingContext = dVisual.RenderOpen()
            ' The background fill goes first, so transparent parts of the visual show this color.
            ' With Colors.Transparent, a PNG keeps its alpha.
            dContext.DrawRectangle(New SolidColorBrush(background), Nothing, New Rect(New Point(0, 0), New Point(width, height)))
            ' BitmapScale applies only to visuals wider than 400, scaled about the centre. With
            ' (0.75, 1) and a width of 800, the content shrinks to 600 wide and leaves 100-unit
            ' background strips on each side. Narrower visuals are drawn at full size whatever
            ' BitmapScale is.
            If width > 400 Then
                dContext.PushTransform(New ScaleTransform(BitmapScale.X, BitmapScale.Y, width / 2, height / 2))
            End If
            ' The visual brush paints the visual into the same rectangle as the background, under
            ' the transform pushed above if there is one.
            dContext.DrawRectangle(vb, Nothing, New Rect(New Point(0, 0), New Point(width, height)))
        End Using
        rtBitmap.Render(dVisual)

        Return rtBitmap

    End Function

    ''' <summary>
    ''' An encoder can be saved only once, so callers pass a new one each time. Errors from
    ''' creating or writing the file are caught here and shown in a message.
    ''' </summary>
    Private Sub SaveUsingEncoder(ByVal visual As FrameworkElement, ByVal fileName As String, ByVal encoder As BitmapEncoder, ByVal background As Color, ByVal scale As System.Windows.Point)

        ' Each call adds exactly one frame, so the encoder writes a single-frame image.
        Dim bFrame As BitmapFrame = BitmapFrame.Create(ToBitmap(visual, background, scale))
        encoder.Frames.Add(bFrame)

        Try
            Using stream As FileStream = File.Create(fileName)
                encoder.Save(stream)
            End Using
        Catch e As Exception
            MessageBox.Show("Error occured when try to save a file.")
        End Try
    End Sub

    ''' <summary>
    ''' Renders one GraphicsImage unrotated to a 96 dpi PNG. The angle is set to 0 for the render
    ''' and then restored, because Images.xml stores the angle separately. SaveToZip moves the image
    ''' to 0,0 and makes it the only graphic on the canvas first, so rendering from the origin
    ''' captures just this image.
    ''' </summary>
    Private Sub SaveImagesForXml(ByVal visual As GraphicsImage, ByVal fileName As String, ByVal encoder As BitmapEncoder)
        Dim temp As Double = visual.OriginalAngle
        visual.OriginalAngle = 0
        visual.RefreshDrawing()

        ' The bitmap size is the image's bounds rounded by CInt. Left 0 and Right 120.4 give a
        ' width of 120 pixels.
        Dim rtBitmap = New RenderTargetBitmap(CInt(visual.Right - visual.Left), CInt(visual.Bottom - visual.Top), 96, 96, PixelFormats.Default)
        Dim vb As New VisualBrush(visual)


        rtBitmap.Render(visual)


        Dim bFrame As BitmapFrame = BitmapFrame.Create(rtBitmap)
        encoder.Frames.Add(bFrame)

        Using stream As FileStream = File.Create(fileName)
            encoder.Save(stream)
        End Using
        visual.OriginalAngle = temp
        visual.RefreshDrawing()

    End Sub

    ''' <summary>
    ''' A canvas containing any GraphicsImage is not written. A message is shown and the Save As
    ''' dialog opens instead. A visual that is no canvas, such as the main window, shows the
    ''' message and writes nothing.
    ''' </summary>
    Private Sub SaveToXml(ByVal visual As FrameworkElement, ByVal fileName As String)
        Dim dc As DrawingCanvas
        dc = TryCast(visual, DrawingCanvas)
        If dc Is Nothing Then
            MessageBox.Show("This file can't be save in xml format. Please select another file format.")
            Return
        End If
        ' Selecting everything before the helper call and clearing the selection after it is how
        ' all graphics on the canvas are gathered. The same bracket appears in SaveToZip and
        ' OpenZip.
        dc.SelectAll()
        Dim list As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(dc)
        dc.UnselectAll()

        For index = 0 To list.Count - 1
            If TypeOf list(index) Is GraphicsImage Then
                MessageBox.Show("This file can't be save in xml format. Please select another file format.")
                ' Reopens the Save As dialog with no path and no model settings, so a project
                ' chosen there is saved without ModelSettings.xml.
                SaveFileAs(visual, Nothing, Nothing)
                Return
            End If
        Next

        ' Only canvases holding no GraphicsImage reach this write.
        dc.Save(fileName)
    End Sub

    ''' <summary>
    ''' Renders the active editor window's view on white with X scale 0.75. Unlike GIF, TIFF, BMP
    ''' and JPG, no watermark is added.
    ''' </summary>
    Private Sub SaveToPng(ByVal visual As FrameworkElement, ByVal fileName As String)
        Dim m_Encoder As PngBitmapEncoder = New PngBitmapEncoder()
        SaveUsingEncoder(CType(TryCast(visual, MainWindow).GetActiveEditorWindow.View, FrameworkElement), fileName, m_Encoder, Colors.White, New System.Windows.Point(0.75, 1))
    End Sub

    Private Sub SaveToGif(ByVal visual As FrameworkElement, ByVal fileName As String)
        Dim m_Encoder As GifBitmapEncoder = New GifBitmapEncoder()
        ' The watermark is added just for the render and removed afterwards, so it appears only in
        ' the exported file.
        TryCast(visual, MainWindow).GetActiveEditorWindow.AddWaterMark()
        SaveUsingEncoder(CType(TryCast(visual, MainWindow).GetActiveEditorWindow.View, FrameworkElement), fileName, m_Encoder, Colors.White, New System.Windows.Point(0.75, 1))
        TryCast(visual, MainWindow).GetActiveEditorWindow.DeleteWaterMark()
    End Sub

    Private Sub SaveToTiff(ByVal visual As FrameworkElement, ByVal fileName As String)
        Dim m_Encoder As TiffBitmapEncoder = New TiffBitmapEncoder()
        TryCast(visual, MainWindow).GetActiveEditorWindow.AddWaterMark()
        SaveUsingEncoder(CType(TryCast(visual, MainWindow).GetActiveEditorWindow.View, FrameworkElement), fileName, m_Encoder, Colors.White, New System.Windows.Point(0.75, 1))
        TryCast(visual, MainWindow).GetActiveEditorWindow.DeleteWaterMark()
    End Sub

    Private Sub SaveToBmp(ByVal visual As FrameworkElement, ByVal fileName As String)
        Dim m_Encoder As BmpBitmapEncoder = New BmpBitmapEncoder()
        TryCast(visual, MainWindow).GetActiveEditorWindow.AddWaterMark()
        SaveUsingEncoder(CType(TryCast(visual, MainWindow).GetActiveEditorWindow.View, FrameworkElement), fileName, m_Encoder, Colors.White, New System.Windows.Point(0.75, 1))
        TryCast(visual, MainWindow).GetActiveEditorWindow.DeleteWaterMark()
    End Sub

    ''' <summary>
    ''' Asks for the quality in a modal dialog before rendering. The value is used however the
    ''' dialog was closed.
    ''' </summary>
    Private Sub SaveToJpg(ByVal visual As FrameworkElement, ByVal fileName As String)
        Dim m_Encoder As JpegBitmapEncoder = New JpegBitmapEncoder()
        ' SelectImageQuality supplies the value for QualityLevel, which JpegBitmapEncoder accepts
        ' from 1 to 100.
        Dim selectquality As New SelectImageQuality
        selectquality.ShowDialog()
        m_Encoder.QualityLevel = selectquality.Quality
        TryCast(visual, MainWindow).GetActiveEditorWindow.AddWaterMark()
        SaveUsingEncoder(CType(TryCast(visual, MainWindow).GetActiveEditorWindow.View, FrameworkElement), fileName, m_Encoder, Colors.White, New System.Windows.Point(0.75, 1))
        TryCast(visual, MainWindow).GetActiveEditorWindow.DeleteWaterMark()
    End Sub
#End Region

#Region "AdditionalShapes"
    ''' <summary>
    ''' Writes "&lt;fileName&gt;\Images.xml" with one Image element per entry. The three lists are
    ''' parallel by position: imagesProperties(i) holds the serialized bounds taken before the image
    ''' was moved, images(i) is the graphic, and indexes(i) is its stacking position. Members of the
    ''' Object lists are resolved at run time. Name is the position i, which matches the
    ''' "&lt;i&gt;.png" file SaveToZip writes for the same image.
    ''' </summary>
    Public Sub SaveImagesXml(ByVal imagesProperties As List(Of Object), ByVal images As List(Of Object), ByVal indexes As List(Of Integer), ByVal fileName As String)
        Dim xmlDoc As New XmlDocument
        Dim xmlNode As XmlNode
        Dim xmlAttribute As XmlAttribute

        Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", Nothing, Nothing)
        xmlDoc.AppendChild(xmlDeclaration)

        Dim xmlImages As XmlElement = xmlDoc.CreateElement("Images")
        xmlDoc.AppendChild(xmlImages)
        ' The count comes from imagesProperties, so images and indexes must be at least as long.
        For index = 0 To imagesProperties.Count - 1

            xmlNode = xmlDoc.CreateElement("Image")

            xmlAttribute = xmlDoc.CreateAttribute("Name")
            xmlAttribute.Value = index.ToString
            xmlNode.Attributes.Append(xmlAttribute)
            xmlAttribute = xmlDoc.CreateAttribute("Left")
            ' Every number is formatted with the en-US culture, so 12.5 is written as "12.5" even
            ' on a machine that uses commas.
            xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).Left)
            xmlNode.Attributes.Append(xmlAttribute)
            xmlAttribute = xmlDoc.CreateAttribute("Top")
            xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).Top)
            xmlNode.Attributes.Append(xmlAttribute)
            xmlAttribute = xmlDoc.CreateAttribute("Right")
            xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).Right)
            xmlNode.Attributes.Append(xmlAttribute)
            xmlAttribute = xmlDoc.CreateAttribute("Bottom")
            xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).Bottom)
            xmlNode.Attributes.Append(xmlAttribute)
            xmlAttribute = xmlDoc.CreateAttribute("OriginalAngle")
            xmlAttribute.Value = String.Format(cultureInfo, "{0}", images(index).OriginalAngle)
            xmlNode.Attributes.Append(xmlAttribute)
            xmlAttribute = xmlDoc.CreateAttribute("Index")
            ' The Integer is converted implicitly to the attribute string. OpenZip compares it as
            ' a number against its stacking counter.
            xmlAttribute.Value = indexes(index)
            xmlNode.Attributes.Append(xmlAttribute)

            Dim props As PropertiesAdditionalShapeBase
            props = TryCast(imagesProperties(index), PropertiesAdditionalShapeBase)
            ' Additional shapes carry their mark, thickness and ARGB color. Plain images get
            ' AdditionalMark 0 and 1 for the rest, and OpenZip treats mark 0 as a plain
            ' GraphicsImage, ignoring those 1s.
            If props IsNot Nothing Then
                xmlAttribute = xmlDoc.CreateAttribute("AdditionalMark")
                xmlAttribute.Value = props.AdditionalMark
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("Thickness")
                xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).Thickness)
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("A")
                xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).A)
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("R")
                xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).R)
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("G")
                xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).G)
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("B")
                xmlAttribute.Value = String.Format(cultureInfo, "{0}", imagesProperties(index).B)
                xmlNode.Attributes.Append(xmlAttribute)
            Else
                xmlAttribute = xmlDoc.CreateAttribute("AdditionalMark")
                xmlAttribute.Value = (0).ToString
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("Thickness")
                xmlAttribute.Value = (1).ToString
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("A")
                xmlAttribute.Value = (1).ToString
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("R")
                xmlAttribute.Value = (1).ToString
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("G")
                xmlAttribute.Value = (1).ToString
                xmlNode.Attributes.Append(xmlAttribute)

                xmlAttribute = xmlDoc.CreateAttribute("B")
                xmlAttribute.Value = (1).ToString
                xmlNode.Attributes.Append(xmlAttribute)
            End If


            xmlImages.AppendChild(xmlNode)

        Next

        ' VB strings have no escapes, so this is two backslashes. Windows path handling treats the
        ' doubled separator as one.
        xmlDoc.Save(String.Format("{0}\\Images.xml", fileName))
    End Sub

    ''' <summary>
    ''' filePath is "&lt;project folder&gt;\&lt;WindowName&gt;.selbetix". The window folder holds
    ''' Opacity.txt, which is empty when no layer is selected, and one archive per EditorLayer
    ''' named 0.selbetix, 1.selbetix and so on. The whole folder is zipped into filePath.
    ''' </summary>
    Private Sub SaveToZip(ByVal visual As FrameworkElement, ByVal filePath As String, ByVal zipExtension As String)
        Dim win As EditorWindow = TryCast(visual, EditorWindow)
        win.Uid = filePath


        'save opacity
        Dim fileNameOpacity As String = filePath.Substring(0, filePath.LastIndexOf("."))
        ' "...\Front.selbetix" becomes the window folder "...\Front", which CreateZip at the end
        ' zips back into "...\Front.selbetix".
        Dim di As New System.IO.DirectoryInfo(fileNameOpacity)

        di.Create()

        'create path
        Dim opacityPath As String = String.Format("{0}\{1}", fileNameOpacity, "Opacity.txt")

        Dim sw As New System.IO.StreamWriter(opacityPath)

        ' Only the selected layer's opacity is stored. OpenZip applies it to the last layer it
        ' restores.
        If win.LayersVM.SelectedLayer IsNot Nothing Then
            sw.WriteLine((win.LayersVM.SelectedLayer.SelectedOpacity).ToString)
        End If

        sw.Close()
        'finish save opacity

        Dim props As New PropertiesDrawCanvas
        ' Default properties with no gradient and a white fill. A canvas that has no properties
        ' gets this object. Once a canvas with its own properties is met, props switches to that
        ' object, so later canvases without properties share it.
        props.GradientFillEnable = False
        props.ObjectFillColor = Colors.White

        ' Counts only EditorLayer children, naming the layer folders 0, 1, 2 in container order.
        ' Other children do not advance it.
        Dim index As Integer = 0
        For Each child As UIElement In win.EditorFieldsContainer.Children
            If TypeOf child Is EditorLayer Then

                Dim canvas As DrawingCanvas = CType(child, EditorLayer).EditorField.DrawCanvas
                If canvas.PropertiesDrawCanvas Is Nothing Then
                    canvas.PropertiesDrawCanvas = props
                Else
                    props = canvas.PropertiesDrawCanvas
                End If
                canvas.SelectAll()
                Dim list As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(canvas)
                canvas.UnselectAll()

                'serialize imagesProperties
                Dim imagesProperties As List(Of Object) = New List(Of Object)

                Dim images As List(Of Object) = New List(Of Object)
                Dim indexes As List(Of Integer) = New List(Of Integer)

                Dim newXPositionImage As Integer
                Dim newYPositionImage As Integer

                ' The code treats list(k) as the graphic at canvas position n-1-k, so count walks
                ' from n-1 down to 0 with index1. With n = 4 and images at list(1) and list(3),
                ' indexes becomes [2, 0].
                Dim count As Integer = list.Count - 1

                For index1 = 0 To list.Count - 1

                    If TypeOf list(index1) Is GraphicsImage Then
                        'save image into xml
                        imagesProperties.Add(list(index1).CreateSerializedObject)
                        newXPositionImage = TryCast(list(index1), GraphicsImage).Left
                        newYPositionImage = TryCast(list(index1), GraphicsImage).Top
                        TryCast(list(index1), GraphicsImage).Left = 0
                        TryCast(list(index1), GraphicsImage).Top = 0
                        TryCast(list(index1), GraphicsImage).Right = TryCast(list(index1), GraphicsImage).Right - newXPositionImage
                        TryCast(list(index1), GraphicsImage).Bottom = TryCast(list(index1), GraphicsImage).Bottom - newYPositionImage

                        ' The rotation is reset to 0 about the image's centre so the PNG is
                        ' rendered unrotated.
                        TryCast(list(index1), GraphicsImage).Transform = New RotateTransform(0, TryCast(list(index1), GraphicsImage).Left + TryCast(list(index1), GraphicsImage).Rectangle.Width / 2, TryCast(list(index1), GraphicsImage).Top + TryCast(list(index1), GraphicsImage).Rectangle.Height / 2)

                        TryCast(list(index1), GraphicsImage).RefreshDrawing()

                        images.Add(list(index1))
                        indexes.Add(count)
                    End If
                    count -= 1
                Next

                For index1 = 0 To indexes.Count - 1
                    ' indexes is in descending order, so removing position 2 before position 0
                    ' does not shift the positions still to be removed.
                    canvas.RemoveAt(indexes(index1))
                Next

                ' For "...\Front.selbetix" and layer 0, this gives the folder "...\Front\0", the
                ' name "0", and the canvas file "...\Front\0\0.xml". This is the layout OpenZip
                ' rebuilds.
                Dim fileName As String = filePath.Substring(0, filePath.LastIndexOf("."))

                fileName = String.Format("{0}\{1}", fileName, index)
                Dim name As String = fileName.Substring(fileName.LastIndexOf("\") + 1, fileName.Count - fileName.LastIndexOf("\") - 1)

                di = New System.IO.DirectoryInfo(fileName)

                di.Create()
                canvas.Save(String.Format("{0}\\{1}.xml", fileName, name))
                'save background 
                canvas.SaveDrawCanwasBackground(String.Format("{0}\{1}", fileName, "Background.xml"))
                'save image background
                Dim brush As ImageBrush = TryCast(canvas.Background, ImageBrush)
                ' Only an ImageBrush background is stored as Background.bmp. Write errors are
                ' swallowed, and the layer is saved without it.
                If brush IsNot Nothing Then
                    Dim m_Encoder As New BmpBitmapEncoder()
                    Dim bFrame As BitmapFrame = BitmapFrame.Create(brush.ImageSource)
                    m_Encoder.Frames.Add(bFrame)
                    Try
                        Using stream As FileStream = File.Create(String.Format("{0}\{1}", fileName, "Background.bmp"))
                            m_Encoder.Save(stream)
                        End Using
                    Catch e As Exception
                    End Try
                End If

                ' Images.xml is written while the images are still at 0,0, but its bounds come
                ' from imagesProperties, which holds the original positions.
                SaveImagesXml(imagesProperties, images, indexes, fileName)

                ' nonImageCount is the number of non-image graphics still on the canvas. All of
                ' them are removed so each image can be rendered alone.
                Dim nonImageCount As Integer = list.Count - images.Count

                ' After the images were removed, the canvas holds nonImageCount graphics at
                ' positions 0 to nonImageCount-1. Removing from the top down empties it.
                For i = nonImageCount - 1 To 0 Step -1
                    canvas.RemoveAt(i)
                Next

                ' Each image is rendered alone on the empty canvas at position 0 and removed
                ' again. It then gets its saved bounds back, returning it to its original place.
                For i = 0 To images.Count - 1
                    canvas.Add(images(i))
                    Dim m_Encoder As New PngBitmapEncoder
                    SaveImagesForXml(images(i), String.Format("{0}\\{1}.png", fileName, i.ToString), m_Encoder)
                    canvas.RemoveAt(0)

                    images(i).Left = imagesProperties(i).Left
                    images(i).Top = imagesProperties(i).Top
                    images(i).Right = imagesProperties(i).Right
                    images(i).Bottom = imagesProperties(i).Bottom

                Next

                ' Re-adding from the last list entry to the first rebuilds the original stacking,
                ' images included, so the open window looks as it did before the save.
                For i = list.Count - 1 To 0 Step -1
                    canvas.Add(list(i))
                Next

                ' The layer folder is zipped into "<n>.selbetix" and deleted before the window
                ' folder is zipped below, so the window archive contains nested archives.
                CreateZip(fileName, "selbetix")
                ' Both the layer canvas and the window record the window archive path in their
                ' Uid.
                canvas.Uid = filePath
                index += 1

            End If

        Next
        ' The window folder plus the given extension rebuilds filePath. "...\Front" and "selbetix"
        ' give "...\Front.selbetix".
        CreateZip(fileNameOpacity, zipExtension)
    End Sub

    ''' <summary>
    ''' Writes "&lt;filePath&gt;.&lt;extension&gt;" from the folder at filePath and then deletes
    ''' that folder with all its contents. Callers must finish writing into the folder before
    ''' calling this. A failed write shows a message and keeps the folder.
    ''' </summary>
    Sub CreateZip(ByVal filePath As String, ByVal extension As String)
        Dim pathLenght As Integer
        Dim currentPosition As Integer
        ' The archive's own name is the folder's last path segment: "C:\a\Cover" gives "Cover".
        currentPosition = filePath.LastIndexOf("\") + 1
        pathLenght = filePath.Count - currentPosition
        Dim zipName As String = filePath.Substring(currentPosition, pathLenght)
        Dim zf As ZipFile = New ZipFile(zipName)
        ' The folder's contents go to the archive root, so extracting into a folder of the same
        ' name, as ExtractZip does, recreates the layout.
        zf.AddDirectory(filePath)
        zf.Password = "Password"

        Try
            zf.Save(String.Format("{0}.{1}", filePath, extension))
        Catch ex As Exception
            MessageBox.Show("Error occured when try to save a file.")
            Return
        End Try
        ' Reached only after a successful write. A failed write keeps the folder, which SaveToPrt
        ' checks before clearing the changed flags.
        My.Computer.FileSystem.DeleteDirectory(filePath, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)

    End Sub

    ''' <summary>
    ''' Extracts next to the archive into a folder named after it without its extension,
    ''' overwriting existing files. "C:\a\Cover.selbetix" extracts into "C:\a\Cover\". Any read or
    ''' extract error shows a message and returns False.
    ''' </summary>
    Function ExtractZip(ByVal zipPath As String) As Boolean

        Try
            Using zipFile As ZipFile = ZipFile.Read(zipPath)
                Dim targetDir As String = zipPath.Substring(0, zipPath.LastIndexOf("."))
                ' The base is normalized to end in exactly one separator. Without it,
                ' "C:\a\Cover2\x" would pass as lying inside "C:\a\Cover".
                Dim basePath As String = System.IO.Path.GetFullPath(targetDir).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
                Dim e As ZipEntry
                For Each e In zipFile
                    Dim entryPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(targetDir, e.FileName))
                    ' An entry whose resolved path lands outside the target folder, through ".."
                    ' or a rooted name, is skipped and not extracted.
                    If Not entryPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
                        Continue For
                    End If
                    e.Extract(targetDir, ExtractExistingFileAction.OverwriteSilently)
                Next
            End Using
        Catch ex As Exception
            MessageBox.Show("Error occured when try to open a file.")
            Return False
        End Try

        Return True
    End Function
#End Region

#Region "Back"

    ''' <summary>
    ''' With a path, opens it if the file exists and otherwise shows a message and returns False.
    ''' Without a path, it shows an open dialog. The dialog's result is not checked: a cancel leaves
    ''' FileName empty and so returns False. True means OpenModelByPath was called, not that
    ''' extraction succeeded. ModelPath is cleared first in every case.
    ''' </summary>
    Public Function OpenTemplate(ByRef visual As FrameworkElement, ByVal path As String) As Boolean
        ModelPath = String.Empty

        If path IsNot Nothing Then
            If File.Exists(path) Then
                OpenModelByPath(visual, path)
                Return True
            Else
                MessageBox.Show("Incorrent path")
                Return False
            End If
        End If

        Dim dlg As New System.Windows.Forms.OpenFileDialog
        If String.IsNullOrEmpty(Me.InitialDirectory) Then
            dlg.InitialDirectory = SettingsManager.Instance.GetTemplateDir
        Else
            dlg.InitialDirectory = Me.InitialDirectory
        End If
        dlg.Filter = "Selbetix Template (*.selbetix)|*.selbetix"
        dlg.ShowDialog()
        If String.IsNullOrEmpty(dlg.FileName) = False Then
            OpenModelByPath(visual, dlg.FileName)
            Return True
        End If
        Return False

    End Function
    ''' <summary>
    ''' The extracted folder is the path minus its extension. model.txt and
    ''' ModelSettings.xml are read first, the windows are built, each "&lt;WindowName&gt;.selbetix"
    ''' is loaded into its window, and the folder is then deleted.
    ''' </summary>
    Public Sub OpenModelByPath(ByRef visual As FrameworkElement, ByVal filePath As String)

        visual.Cursor = Cursors.Wait
        ' "C:\a\Cover.selbetix" gives "C:\a\Cover", the folder that ExtractZip unpacks into.
        Dim fileName As String = filePath.Substring(0, filePath.LastIndexOf("."))
        Me.InitialDirectory = filePath.Substring(0, filePath.LastIndexOf("\"))

        ' On failure, ExtractZip has already shown its message and nothing else runs.
        If (ExtractZip(filePath)) Then

            ' Holds the first line of model.txt, the model index parsed when the window list is
            ' built.
            Dim modelItemI = ""
            Dim modelHardcover As Boolean
            Dim modelBookCount As Integer
            Dim projectPath As String = String.Empty
            Dim modelBackgrounColor As Color

            ' Files are classified by extension only: any .txt is read as model.txt and any .xml
            ' as ModelSettings.xml. The window archives and flatten.png are skipped in this pass.
            For Each fileItem As String In System.IO.Directory.GetFiles(fileName)

                If fileItem.Substring(fileItem.LastIndexOf(".")) = ".txt" Then
                    Dim sr As New StreamReader(fileItem)
                    modelItemI = sr.ReadLine
                    projectPath = sr.ReadLine
                    ' Lines three to five are parsed together. A failure leaves that value and the
                    ' ones after it at their defaults: False, 0, and an all-zero Color, which is
                    ' transparent.
                    Try
                        modelHardcover = Boolean.Parse(sr.ReadLine)
                        modelBookCount = Integer.Parse(sr.ReadLine)
                        modelBackgrounColor = CType(ColorConverter.ConvertFromString(sr.ReadLine), Color)
                    Catch ex As Exception
                    End Try

                    sr.Close()
                End If
                If fileItem.Substring(fileItem.LastIndexOf(".")) = ".xml" Then
                    Dim sr As New StreamReader(fileItem)
                    Dim _modelSettings As New ModelSettingsProperty
                    Dim s As New XmlSerializer(_modelSettings.GetType)

                    ' Read back as the same type that SaveToPrt serialized.
                    _modelSettings = CType(s.Deserialize(sr), ModelSettingsProperty)

                    sr.Close()
                    TryCast(visual, MainWindow).ModelSettings = _modelSettings
                End If
            Next

            ' The model index, hardcover flag, book count and background color from model.txt
            ' decide which editor windows are returned, and those windows are matched to archives
            ' below.
            Dim listWindows = TryCast(visual, MainWindow).GetModelList(Integer.Parse(modelItemI), filePath, modelHardcover, modelBookCount, modelBackgrounColor)

            For Each fileItem As String In System.IO.Directory.GetFiles(fileName)

                ' Each window archive is matched to a window by name. An archive with no matching
                ' window is ignored.
                If (fileItem.Substring(fileItem.LastIndexOf(".")) = ".selbetix") Then
                    For Each win As EditorWindow In listWindows
                        ' Compares the name between the last "\" and the last ".":
                        ' "...\Front.selbetix" gives "Front".
                        If win.WindowName = fileItem.Substring(fileItem.LastIndexOf("\") + 1, fileItem.LastIndexOf(".") - fileItem.LastIndexOf("\") - 1) Then
                            OpenZip(win, fileItem)
                            ' Loading counts as no change, so a freshly opened project starts
                            ' unmodified.
                            win.DrawCanvas.GetGraphicsList()
                            win.IsChanged = False
                        End If
                    Next
                End If

            Next
            ' Deletes the extracted folder along with everything OpenZip unpacked inside it.
            My.Computer.FileSystem.DeleteDirectory(fileName, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            visual.Cursor = Cursors.Arrow
        End If

    End Sub

    ''' <summary>
    ''' Lets the user pick a project, extracts it, loads the PNG at the folder root (flatten.png
    ''' from SaveToPrt) into a BitmapImage, and records the model name. A cancelled dialog sets
    ''' Cancel to True and returns a BitmapImage that was never initialized. Cancel is only ever set
    ''' to True here.
    ''' </summary>
    Public Function OpenFlattenImage() As BitmapImage
        Dim bImage As New BitmapImage
        Dim fileName = String.Empty
        Dim dlg As New System.Windows.Forms.OpenFileDialog
        If String.IsNullOrEmpty(Me.InitialDirectory) Then
            dlg.InitialDirectory = SettingsManager.Instance.GetTemplateDir
        Else
            dlg.InitialDirectory = Me.InitialDirectory
        End If
        dlg.Filter = "Selbetix Template (*.selbetix)|*.selbetix"
        dlg.ShowDialog()
        If String.IsNullOrEmpty(dlg.FileName) = False Then
            Dim FilePath As String
            FilePath = dlg.FileName
            fileName = FilePath.Substring(0, FilePath.LastIndexOf("."))
            Dim currentModelName As String = fileName.Substring(fileName.LastIndexOf("\") + 1)
            Me.InitialDirectory = FilePath.Substring(0, FilePath.LastIndexOf("\"))

            If (ExtractZip(FilePath)) Then

                For Each fileItem As String In System.IO.Directory.GetFiles(fileName)

                    If fileItem.Substring(fileItem.LastIndexOf(".")) = ".png" Then

                        ' The file is copied into memory so it can be closed while the image keeps
                        ' its own stream.
                        Dim imageFile As New FileStream(fileItem, System.IO.FileMode.Open)

                        Dim memStream As New MemoryStream()
                        ' VB array bounds are inclusive, so the buffer holds Length+1 bytes and
                        ' ends with one zero byte after the file data.
                        Dim bytes As Byte() = New Byte(imageFile.Length) {}
                        Dim index As Long
                        For index = 0 To imageFile.Length - 1
                            bytes(index) = imageFile.ReadByte()
                        Next index
                        memStream.Write(bytes, 0, bytes.Length)
                        memStream.Seek(0, SeekOrigin.Begin)

                        bImage.BeginInit()
                        bImage.StreamSource = memStream
                        bImage.EndInit()

                        imageFile.Close()

                    End If

                Next

            End If
            ' "C:\a\Cover.selbetix" gives the model name "Cover".
            GlobalDrawingState.CombineModelSettings.CurrentModelName = currentModelName
            ' An archive that could not be read leaves no folder to delete.
            If Directory.Exists(fileName) Then My.Computer.FileSystem.DeleteDirectory(fileName, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)

        Else
            Cancel = True
        End If


        Return bImage
    End Function

    ''' <summary>
    ''' Rebuilds an editor window's layers from "&lt;WindowName&gt;.selbetix", unpacking first the
    ''' window archive and then each layer archive inside it. visual must be an EditorWindow.
    ''' </summary>
    Public Sub OpenZip(ByRef visual As FrameworkElement, ByVal filePath As String)
        Dim win As EditorWindow = TryCast(visual, EditorWindow)
        If (ExtractZip(filePath)) Then
            Dim fileName As String = filePath.Substring(0, filePath.LastIndexOf("."))

            'open opacity
            Dim dir As New System.IO.DirectoryInfo(fileName)
            ' Counted before any layer archive is extracted. It includes only the files at the
            ' folder root: the layer archives plus Opacity.txt.
            Dim fileCount As Integer = dir.GetFiles().Count

            ' The window's own first layer goes before the saved layers come in, so each one
            ' added is selected in turn and every layer stays shown.
            win.LayersVM.DeleteLayer(win.LayersVM.LayersCollection.Item(0))
            win.EditorFieldsContainer.Children.RemoveAt(0)

            ' The folder holds 0.selbetix to (fileCount - 2).selbetix and Opacity.txt. Each layer
            ' archive is opened, in number order, into a layer of its own. Opacity.txt comes last
            ' and sets the opacity of the last layer, the one then selected.
            For fileIndex = 0 To fileCount - 1
            ' With fileCount 3, the loop opens "0.selbetix", then "1.selbetix", and finally
            ' "Opacity.txt".
            filePath = If(fileIndex < fileCount - 1, String.Format("{0}\{1}.selbetix", fileName, fileIndex), String.Format("{0}\Opacity.txt", fileName))

            If filePath.Substring(filePath.LastIndexOf(".")) = ".txt" Then
                Dim path As String = filePath

                Dim sr As New StreamReader(path)
                ' An empty Opacity.txt, written when no layer was selected at save time, gives
                ' Nothing and leaves the opacity as it is.
                path = sr.ReadLine
                If path IsNot Nothing Then
                    win.LayersVM.SelectedLayer.SelectedOpacity = Double.Parse(path)
                End If
                sr.Close()
                'finish open opacity

            ElseIf (ExtractZip(filePath)) Then
                'add new layer
                Dim layer As EditorLayer = CType(win.LayersVM.AddLayer, EditorLayer)
                ' Lays the new layer out, so the next one added takes its size.
                win.UpdateLayout()

                'get editor fields and load them
                Dim dc As DrawingCanvas = layer.DrawCanvas

                ' The canvas records the layer archive path in its Uid.
                dc.Uid = filePath

                ' This strips the folder and the extension. "...\Front\0.selbetix"
                ' gives "0", and the path becomes "...\Front\0\0.xml", matching the layout
                ' written by SaveToZip.
                Dim layerName As String = filePath.Substring(filePath.LastIndexOf("\") + 1, filePath.LastIndexOf(".") - filePath.LastIndexOf("\") - 1)
                filePath = String.Format("{0}\{1}\{2}", filePath.Substring(0, filePath.LastIndexOf("\")), layerName, String.Format("{0}.xml", layerName))
                ' The canvas is cleared before loading, so only the saved non-image graphics are
                ' on it. Selecting all lets the helper call below gather them.
                dc.Clear()
                dc.Load(filePath)
                dc.SelectAll()
                ' Points to "<layer folder>\Background.xml", the file written by
                ' SaveDrawCanwasBackground.
                Dim tempXml As String = String.Format("{0}\{1}", filePath.Substring(0, filePath.LastIndexOf("\")), "Background.xml", String.Format("{0}.xml", layerName))

                dc.LoadBackground(tempXml)
                ' A saved BMP background is restored as a stretched ImageBrush over the canvas.
                If System.IO.File.Exists(String.Format("{0}\{1}", filePath.Substring(0, filePath.LastIndexOf("\")), "Background.bmp")) Then
                    Dim bImage As New BitmapImage
                    Dim imageFile As New FileStream(String.Format("{0}\{1}", filePath.Substring(0, filePath.LastIndexOf("\")), "Background.bmp"), System.IO.FileMode.Open)
                    Dim memStream As New MemoryStream()
                    Dim bytes As Byte() = New Byte(imageFile.Length) {}
                    Dim index As Long
                    For index = 0 To imageFile.Length - 1
                        bytes(index) = imageFile.ReadByte()
                    Next index
                    memStream.Write(bytes, 0, bytes.Length)
                    memStream.Seek(0, SeekOrigin.Begin)
                    bImage.BeginInit()
                    bImage.StreamSource = memStream
                    bImage.EndInit()
                    imageFile.Close()
                    Dim image As New ImageBrush
                    image.ImageSource = bImage
                    image.Stretch = Stretch.Fill
                    dc.Background = image
                End If

                ' Holds the loaded non-image graphics in the order the helper gives, the same
                ' order SaveToZip worked with.
                Dim list As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(dc)
                dc.UnselectAll()

                ' Now the layer folder with a trailing "\", used as a prefix for Images.xml and
                ' "<Name>.png".
                filePath = filePath.Substring(0, filePath.LastIndexOf("\") + 1)

                Dim XDOC As XDocument
                ' With DtdProcessing.Prohibit, a DTD in Images.xml makes the reader throw instead
                ' of processing it. SaveImagesXml writes none.
                Using reader As XmlReader = XmlReader.Create(String.Format("{0}Images.xml", filePath), New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit})
                    XDOC = XDocument.Load(reader)
                End Using


                ' Every attribute is taken as a string. The numbers are parsed further down, and
                ' Index is compared with the stacking counter.
                Dim savedImages = From temp In XDOC.Descendants("Image")
                        Select Name = temp.Attribute("Name").Value,
                               Left = temp.Attribute("Left").Value,
                               Top = temp.Attribute("Top").Value,
                               Right = temp.Attribute("Right").Value,
                               Bottom = temp.Attribute("Bottom").Value,
                               Index = temp.Attribute("Index").Value,
                               AdditionalMark = temp.Attribute("AdditionalMark").Value,
                               Thickness = temp.Attribute("Thickness").Value,
                               OriginalAngle = temp.Attribute("OriginalAngle").Value,
                               A = temp.Attribute("A").Value,
                               R = temp.Attribute("R").Value,
                               G = temp.Attribute("G").Value,
                               B = temp.Attribute("B").Value


                ' All loaded graphics are taken off, so they can be added back interleaved with
                ' the images by stacking position.
                For i = list.Count - 1 To 0 Step -1
                    dc.RemoveAt(i)
                Next

                'check inserts additional shape
                Dim graphicCount As Integer = list.Count + savedImages.Count
                Dim savedImageCount As Integer = savedImages.Count

                ' Images.xml lists images with descending Index, so walking it backward gives
                ' ascending Index. Example: 4 graphics and Index values [2, 0]. Position 0 gets an
                ' image, position 1 gets list(1), position 2 gets the other image, and position 3
                ' gets list(0).
                Dim savedImageIndex As Integer = savedImageCount - 1
                Dim listIndex As Integer = list.Count - 1
                For index = 0 To graphicCount - 1

                    ' The Count test keeps savedImages(-1) from being read when the layer has no
                    ' images. The first test holds whenever the layer has at least one image.
                    If savedImageIndex < savedImageCount AndAlso savedImages.Count <> 0 AndAlso savedImages(savedImageIndex).Index = index Then

                        Dim tempImage As New BitmapImage
                        ' The PNG is found by the Name attribute, the element's position in
                        ' Images.xml, as written by SaveToZip.
                        Dim imageFile As New FileStream(String.Format("{0}{1}.png", filePath, savedImages(savedImageIndex).Name), System.IO.FileMode.Open)

                        'wczytywanie obrazka
                        Dim memStream As New MemoryStream()
                        Dim bytes As Byte() = New Byte(imageFile.Length) {}
                        Dim byteIndex As Long
                        For byteIndex = 0 To imageFile.Length - 1
                            bytes(byteIndex) = imageFile.ReadByte()
                        Next byteIndex
                        memStream.Write(bytes, 0, bytes.Length)
                        memStream.Seek(0, SeekOrigin.Begin)
                        tempImage.BeginInit()
                        tempImage.StreamSource = memStream
                        tempImage.EndInit()
                        imageFile.Close()


                        Dim drw As DrawingVisual
                        Dim OpenDrawingContext As DrawingContext
                        drw = New DrawingVisual()
                        OpenDrawingContext = drw.RenderOpen()
                        Dim width As Integer = Double.Parse(savedImages(savedImageIndex).Right) - Double.Parse(savedImages(savedImageIndex).Left)
                        Dim height As Integer = Double.Parse(savedImages(savedImageIndex).Bottom) - Double.Parse(savedImages(savedImageIndex).Top)
                        Dim imageRect As New Rect(0, 0, width, height)
                        OpenDrawingContext.DrawImage(tempImage, imageRect)

                        OpenDrawingContext.Close()

                        Dim s As AdditionalShapeBase
                        ' A nonzero mark rebuilds an additional shape with its saved bounds,
                        ' thickness and ARGB color. Only the ThumbTaask mark has a case here.
                        If savedImages(savedImageIndex).AdditionalMark <> 0 Then
                            Select Case savedImages(savedImageIndex).AdditionalMark
                                Case AdditionalMarks.ThumbTaask
                                    s = New ThumbTaskAdditionalShape(Double.Parse(savedImages(savedImageIndex).Left, cultureInfo), Double.Parse(savedImages(savedImageIndex).Top, cultureInfo), Double.Parse(savedImages(savedImageIndex).Right, cultureInfo), Double.Parse(savedImages(savedImageIndex).Bottom, cultureInfo),
                                                                     Double.Parse(savedImages(savedImageIndex).Thickness, cultureInfo), 1, tempImage, 0, Byte.Parse(savedImages(savedImageIndex).A), Byte.Parse(savedImages(savedImageIndex).R), Byte.Parse(savedImages(savedImageIndex).G), Byte.Parse(savedImages(savedImageIndex).B))
                            End Select
                            ' The shape is built with angle 0, and the saved angle is set
                            ' afterwards.
                            s.OriginalAngle = Double.Parse(savedImages(savedImageIndex).OriginalAngle, cultureInfo)
                            dc.Add(s)
                        Else
                            ' A plain image gets its saved bounds, a transparent color and the
                            ' loaded PNG.
                            Dim shape = New GraphicsImage(Double.Parse(savedImages(savedImageIndex).Left, cultureInfo), Double.Parse(savedImages(savedImageIndex).Top, cultureInfo), Double.Parse(savedImages(savedImageIndex).Right, cultureInfo), Double.Parse(savedImages(savedImageIndex).Bottom, cultureInfo), 1, Colors.Transparent, tempImage, 0)
                            ' Only angles that are not multiples of 90 are applied. A saved 45 is
                            ' set and redrawn, while 0, 90 and 180 leave the image at the
                            ' constructor's angle.
                            If Double.Parse(savedImages(savedImageIndex).OriginalAngle, cultureInfo) Mod 90 <> 0 Then
                                shape.OriginalAngle = Double.Parse(savedImages(savedImageIndex).OriginalAngle, cultureInfo)
                                shape.RefreshDrawing()
                            End If
                            dc.Add(shape)
                        End If

                        ' savedImageIndex is clamped at 0 so savedImages(savedImageIndex) stays
                        ' valid after every image has been placed. Index only grows, so the first
                        ' image's Index cannot match again.
                        savedImageIndex -= 1
                        If savedImageIndex < 0 Then
                            savedImageIndex = 0
                        End If
                    Else
                        ' Non-image graphics come from the end of the list first, mirroring the
                        ' reversed order used when saving.
                        dc.Add(list(listIndex))
                        listIndex -= 1
                        HelperFunctions.ApplyFillTool(dc, True)
                    End If
                Next

            End If
            Next
            ' Restoring the layers leaves no step to undo, so Undo can't take them away again.
            win.ActionsStack.Stack.Clear()
        End If

    End Sub

#End Region

#Region "Property"
    Private f_Cancel As Boolean
    ''' <summary>
    ''' Set to True by OpenFlattenImage when its dialog returns no file. Nothing in this class sets
    ''' it back to False.
    ''' </summary>
    Public Property Cancel As Boolean
        Get
            Return f_Cancel
        End Get
        Set(ByVal value As Boolean)
            f_Cancel = value
        End Set
    End Property

    Private f_path As String = String.Empty
    ''' <summary>
    ''' OpenTemplate empties it on every call. Nothing else in this class assigns it.
    ''' </summary>
    Public Property ModelPath As String
        Get
            Return f_path
        End Get
        Set(ByVal value As String)
            f_path = value
        End Set
    End Property

    ''' <summary>
    ''' Shared start folder of the save, export and open dialogs. SaveFileSub, Save3DImage,
    ''' OpenModelByPath and OpenFlattenImage set it to the folder of the last file handled.
    ''' </summary>
    Public Property InitialDirectory As String
        Get
            Return f_InitialDirectory
        End Get
        Set(ByVal value As String)
            f_InitialDirectory = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Turns commas into dots before parsing, so "1,5" becomes "1.5". Double.Parse then uses the
    ''' current culture, and the result is 1.5 only where that culture's decimal separator is ".".
    ''' </summary>
    Public Function StringToDouble(ByVal str As String) As Double
        Return Double.Parse(str.Replace(",", "."))
    End Function

End Class
