' Wraps one editor layer for the layers panel, keeping the layer's drawing canvas, its editor
' control, its position text and a link back to the owning LayersViewModel. Visibility and opacity
' changes go straight onto the editor control or the canvas's parent Grid. Color changes also run
' a ChangeBackgroundAction against the parent's selected editor window. The delete command removes
' the layer first from that window and then from the parent's collection. The editor layer must be
' a FrameworkElement and its canvas must sit in a Grid, or the casts in these setters fail.
Imports System.Windows
Imports System.Windows.Controls

Namespace ViewModels
    ''' <summary>
    ''' Layer view model class
    ''' </summary>
    Public Class LayerViewModel
        Inherits BaseViewModel

#Region "Variable"
        ''' <summary>
        ''' Canvas of the layer
        ''' </summary>
        Private _drawCanvas As DrawToolsLib.DrawingCanvas

        Private _deleteCommand As System.Windows.Input.ICommand
        Private _showHideCommand As System.Windows.Input.ICommand

        ''' <summary>
        ''' Holds the layer's index as text. LayersViewModel writes it and parses it back with
        ''' Convert.ToInt32 when renumbering, so it must stay a plain integer string.
        ''' </summary>
        Private _layerPosition As String

        Private _selectedColor As System.Windows.Media.Color = System.Windows.Media.Colors.White

        Private _selectedOpacity As Double = 1.0

        Private _parentVM As LayersViewModel

        ''' <summary>
        ''' Instance of editor field
        ''' </summary>
        Private _editorLayer As Windows.IEditorLayer


#End Region

#Region "Constructor"

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByVal layersVM As LayersViewModel, ByVal edLayer As Windows.IEditorLayer)
            ' The canvas is read once here; a later EditorLayer assignment does not refresh
            ' DrawCanvas.
            DrawCanvas = edLayer.DrawCanvas()
            _parentVM = layersVM
            _editorLayer = edLayer

        End Sub


#End Region

#Region "Public Properties"
        ''' <summary>
        ''' One-shot flag: when set, the next SelectedColor assignment skips running a background
        ''' action and clears the flag again.
        ''' </summary>
        Private _isFromAction As Boolean
        Public Property IsFromAction() As Boolean
            Get
                Return _isFromAction
            End Get
            Set(value As Boolean)
                _isFromAction = value
            End Set

        End Property
        Private _isVisible As Boolean = True
        Public Property IsVisible() As Boolean
            Get
                Return _isVisible
            End Get
            Set(value As Boolean)
                _isVisible = value
                ' TryCast gives Nothing when the editor layer is not a FrameworkElement, and the
                ' assignment then throws NullReferenceException.
                If value Then
                    TryCast(_editorLayer, FrameworkElement).Visibility = Visibility.Visible
                Else
                    TryCast(_editorLayer, FrameworkElement).Visibility = Visibility.Collapsed
                End If
                NotifyPropertyChanged("IsVisible")
            End Set
        End Property

        Public Property SelectedOpacity() As Double
            Get
                Return _selectedOpacity
            End Get
            Set(ByVal value As Double)
                _selectedOpacity = value
                ' CType throws InvalidCastException if the canvas parent is not a Grid. The
                ' opacity applies to that whole Grid, not only the canvas.
                CType(DrawCanvas.Parent, Grid).Opacity = value
                NotifyPropertyChanged("SelectedOpacity")
                NotifyPropertyChanged("DrawCanvas")

            End Set
        End Property
        ''' <summary>
        ''' Selected color
        ''' </summary>
        Public Property SelectedColor() As System.Windows.Media.Color
            Get
                Return _selectedColor
            End Get
            Set(ByVal value As System.Windows.Media.Color)
                ' Only a change not flagged by IsFromAction creates and runs the action. A change
                ' coming from an action sets IsFromAction first, so no second action is created.
                ' Either way the new color is stored and reported below.
                If Not IsFromAction Then
                    Dim action As New Actions.MenuActions.ChangeBackgroundAction(DrawCanvas, New System.Windows.Media.SolidColorBrush(value), Me._parentVM.SelectedEditorWindow)
                    action.ExecuteAction()
                Else
                    IsFromAction = False

                End If


                _selectedColor = value
                NotifyPropertyChanged("SelectedColor")
                NotifyPropertyChanged("DrawCanvas")
            End Set
        End Property
        ''' <summary>
        ''' Canvas of the layer
        ''' </summary>
        Public Property DrawCanvas() As DrawToolsLib.DrawingCanvas
            Get
                Return _drawCanvas
            End Get
            Set(ByVal value As DrawToolsLib.DrawingCanvas)
                _drawCanvas = value
                NotifyPropertyChanged("DrawCanvas")
            End Set
        End Property

        ''' <summary>
        ''' Property of layer editor
        ''' </summary>
        ''' <returns>returns EditorField</returns>
        Public Property EditorLayer() As Windows.IEditorLayer
            Get
                Return _editorLayer
            End Get
            Set(ByVal value As Windows.IEditorLayer)
                _editorLayer = value
            End Set
        End Property

        ''' <summary>
        ''' Get/set layer position
        ''' </summary>
        ''' <returns>Layer position</returns>
        Public Property LayerPosition() As String
            Get
                Return _layerPosition
            End Get
            Set(ByVal value As String)
                _layerPosition = value

                NotifyPropertyChanged("LayerPosition")
            End Set
        End Property
#End Region

#Region "Delegate Commands Initialisers"
        ''' <summary>
        ''' Getter of delete command
        ''' </summary>
        ''' <returns>Icommand instance, implements Delegate command pattern</returns>
        Public ReadOnly Property DeleteCommand() As System.Windows.Input.ICommand
            Get
                ' Created on first read and reused afterwards, so every binding gets the same
                ' command instance.
                If _deleteCommand Is Nothing Then
                    _deleteCommand = New CommandForBinding.DelegateCommand(Of Object)(AddressOf OnDeleteClick)
                End If

                Return _deleteCommand
            End Get
        End Property

        ''' <summary>
        ''' Getter of showHide command
        ''' </summary>
        ''' <returns>Icommand instance, implements Delegate command pattern</returns>
        Public ReadOnly Property ShowHideCommand() As System.Windows.Input.ICommand
            Get
                If _showHideCommand Is Nothing Then
                    _showHideCommand = New CommandForBinding.DelegateCommand(Of Object)(AddressOf OnShowHideClick)
                End If
                Return _showHideCommand
            End Get
        End Property

#End Region

#Region "Private Commands functions"
        ''' <summary>
        ''' Delete layer when you click to delete layer button
        ''' </summary>
        Private Sub OnDeleteClick(ByVal p As Object)
            ' The editor window drops the control first. The parent collection then removes this
            ' view model, picks a new selection and renumbers the remaining positions.
            _parentVM.SelectedEditorWindow.DeleteLayer(Me._editorLayer)

            _parentVM.DeleteLayer(Me)
        End Sub
        ''' <summary>
        ''' Hide/show layer when you click to hide/show button
        ''' </summary>
        Private Sub OnShowHideClick(ByVal p As Object)
            ' Toggles the control directly; _isVisible keeps its value and no IsVisible change is
            ' reported.
            Dim layerControl As FrameworkElement = TryCast(Me._editorLayer, FrameworkElement)
            If layerControl.Visibility = System.Windows.Visibility.Visible Then
                layerControl.Visibility = System.Windows.Visibility.Collapsed
            Else
                layerControl.Visibility = System.Windows.Visibility.Visible
            End If
        End Sub
#End Region

#Region "Pulic function"

        Public Sub HideLayer()
            Dim layerControl As FrameworkElement = TryCast(Me._editorLayer, FrameworkElement)
            ' The IsVisible setter already collapses the control and reports the change; the next
            ' line sets the same Visibility again.
            Me.IsVisible = False
            layerControl.Visibility = System.Windows.Visibility.Collapsed

        End Sub

        Public Sub ShowLayer()
            Dim layerControl As FrameworkElement = TryCast(Me._editorLayer, FrameworkElement)
            Me.IsVisible = True
            layerControl.Visibility = System.Windows.Visibility.Visible
        End Sub
#End Region

    End Class
End Namespace
