Imports System.Windows.Media
Imports DrawToolsLib
Imports System.Windows
Imports System.Windows.Controls
Imports SELBETIX.Core.Windows

Namespace Actions.MenuActions

    ''' <summary>
    ''' Changes background color
    ''' </summary>
    Public Class ChangeBackgroundAction
        Implements IAction

        'Background color that should be applied
        Private _currentColor As Brush
        'Color value that was before action execution
        Private _tempColor As Brush
        'Draw canvas contains drawing items
        Private _drawCanvas As DrawingCanvas
        'Editor window the action executed on
        Private _editorWindow As IEditorWindow

        ' Draw canvas property
        Public Property DrawCanvas() As DrawingCanvas
            Get
                Return _drawCanvas
            End Get
            Set(value As DrawingCanvas)
                _drawCanvas = value
            End Set
        End Property

        ' Event occures after action executed.
        Public Event AfterExecute(ByVal sender As Object, ByVal e As EventArgs) Implements IAction.AfterExecute
        Public Event BeforeExecute(ByVal sender As Object, ByVal e As EventArgs) Implements IAction.BeforeExecute

        ''' <summary>
        ''' Creates new action instance
        ''' </summary>
        ''' <param name="drawCanvas">Draw canvas needs to be changed</param>
        ''' <param name="newColor">New color</param>
        ''' <param name="editorWindow">UI control that performs action</param>
        Public Sub New(ByVal drawCanvas As DrawingCanvas, ByVal newColor As Brush, ByVal editorWindow As IEditorWindow)
            _drawCanvas = drawCanvas
            ' The old background is read when the action is built, not when it runs. Undo restores
            ' whatever brush the canvas had at construction.
            _tempColor = drawCanvas.Background
            _currentColor = newColor
            _editorWindow = editorWindow
        End Sub

        ' Executes action.
        Public Function ExecuteAction() As ExecuteStatus Implements IAction.ExecuteAction
            DrawCanvas.Background = _currentColor
            ' The action is registered with the editor window only after the new brush has been
            ' applied.
            _editorWindow.AddTopAction(Me)
        End Function

        ' Gets action id.
        Public ReadOnly Property Id() As System.Guid Implements IAction.Id
            Get

            End Get
        End Property

        ''' <summary>
        ''' Gets a sign shows that action can be performed.
        ''' </summary>
        Public ReadOnly Property IsCanExecuteAction As Boolean Implements IAction.IsCanExecuteAction
            Get
                Return True
            End Get
        End Property

        ' Get if action is stack action.
        Public ReadOnly Property IsStackAction As Boolean Implements IAction.IsStackAction
            Get
                Return True
            End Get
        End Property

        ' Gets action name.
        Public ReadOnly Property Name As String Implements IAction.Name
            Get
                Return "ChangeBackgroundAction"
            End Get
        End Property

        ' Perform redo action.
        Public Function [Redo]() As ExecuteStatus Implements IAction.Redo
            ExchangeColors()

        End Function

        ' Perform undo action.
        Public Function Undo() As ExecuteStatus Implements IAction.Undo
            ExchangeColors()

        End Function

        'Changes current background color and old one
        Private Sub ExchangeColors()
            DrawCanvas.Background = _tempColor
            ' The flag is set before SelectedColor is written, so the layer sees the coming color
            ' change as made by an action.
            _editorWindow.LayersVM.SelectedLayer.IsFromAction = True
            ' The background must be a SolidColorBrush. Any other brush type makes Undo and Redo
            ' throw InvalidCastException.
            _editorWindow.LayersVM.SelectedLayer.SelectedColor = CType(DrawCanvas.Background, SolidColorBrush).Color
            _tempColor = _currentColor
            _currentColor = DrawCanvas.Background
        End Sub
    End Class
End Namespace
