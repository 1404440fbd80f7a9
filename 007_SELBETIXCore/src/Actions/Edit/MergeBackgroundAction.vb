' Flattens the selected drawing graphics into the canvas background. The current background and
' each selected graphic are rendered into one bitmap the size of the canvas. The graphics are then
' deleted, and the bitmap becomes the new background brush. Undo relies on the canvas's own undo
' to bring the deleted graphics back, and it restores the background saved in the starting state.
' Redo runs the merge again.
Imports System.Windows.Controls
Imports SELBETIX.Core.Constants
Imports SELBETIX.Core.Shapes
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports DrawToolsLib

Namespace Actions.Edit
Public Class MergeBackgroundAction
    Inherits StackCommandAction(Of ActionStates.EditorWindowState)

    Sub New(ByVal actionStateValue As ActionState(Of ActionStates.EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub

    Private canExecuteValue As Boolean = True
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.EditorWindowState)) As ActionGenerals.ExecuteStatus

        Dim _editorWindow As Windows.IEditorWindow = p_actionState.State.EditorWindowControl
        ' The selection is read before anything changes, since DeleteSelection below removes these
        ' same graphics from the canvas.
        Dim lst = DrawToolsLib.HelperFunctions.GetSelectedGraphicCollection(_editorWindow.DrawCanvas)
        Dim _newBackGround As New System.Windows.Media.ImageBrush()
        Dim _rectToMerge As New System.Windows.Shapes.Rectangle
        _rectToMerge.Width = _editorWindow.DrawCanvas.ActualWidth
        _rectToMerge.Height = _editorWindow.DrawCanvas.ActualHeight
        _rectToMerge.Fill = _editorWindow.DrawCanvas.Background
        _newBackGround.ImageSource = GetImageOfControl(_rectToMerge, lst)
        ' The bitmap is sized to the canvas ActualWidth and ActualHeight at merge time, and Fill
        ' stretches it if the canvas size later changes.
        _newBackGround.Stretch = Stretch.Fill
        HelperFunctions.DeleteSelection(_editorWindow.DrawCanvas)
        _editorWindow.DrawCanvas.Background = _newBackGround
        

    End Function

    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property

    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "MergeBackgroundActionName"
        End Get
    End Property

    ''' <summary>
    ''' get Image from object
    ''' </summary>

    Private Function getImageFromControl(ByVal mergeRectangle As System.Windows.Shapes.Rectangle, ByVal visualColl As List(Of GraphicsBase)) As PngBitmapEncoder

        Dim size As New System.Windows.Size(mergeRectangle.Width, mergeRectangle.Height)
        Dim encoder As New PngBitmapEncoder()
        ' At 96 DPI one pixel matches one device-independent unit, and CInt rounds the canvas
        ' size, so a 640.4 by 480 canvas gives a 640 by 480 bitmap.
        Dim renderTargetBitmap As RenderTargetBitmap = New RenderTargetBitmap(CInt(size.Width), CInt(size.Height), 96, 96, PixelFormats.Pbgra32)

        Dim drawingVisual As New DrawingVisual
        Using drawingContext As DrawingContext = drawingVisual.RenderOpen()
            drawingContext.DrawRectangle(mergeRectangle.Fill, Nothing, New System.Windows.Rect(size))
        End Using
        renderTargetBitmap.Render(drawingVisual)
        ' Each Render call draws over what is already in the bitmap, so graphics later in the list
        ' appear above earlier ones and all of them sit above the background. IsSelected is
        ' cleared around each render so that drawing which depends on selection is left out of the
        ' image, and it is set back afterwards.
        For Each _graphUIElement In visualColl
            _graphUIElement.IsSelected = False
            renderTargetBitmap.Render(_graphUIElement)
            _graphUIElement.IsSelected = True
        Next
        encoder.Frames.Add(BitmapFrame.Create(renderTargetBitmap))
        Return encoder
    End Function

    Private Function GetImageOfControl(ByVal controlToConvert As System.Windows.Shapes.Rectangle, ByVal visualColl As List(Of GraphicsBase)) As System.Windows.Media.ImageSource
        Return getImageFromControl(controlToConvert, visualColl).Frames(0)
    End Function
    Public Overrides Function Redo() As ActionGenerals.ExecuteStatus
        Return ExecuteActionEvent(ActionState)
    End Function

    Public Overrides Function Undo() As ActionGenerals.ExecuteStatus
        ActionState.State.EditorWindowControl.DrawCanvas.Undo()
        ActionState.State.DrawingFieldBackGround = ActionStateBegin.State.DrawingFieldBackGround
        ActionState.State.EditorWindowControl.DrawCanvas.Background = ActionStateBegin.State.DrawingFieldBackGround
        Return ActionGenerals.ExecuteStatus.DoneSuccess
    End Function

End Class
End Namespace
