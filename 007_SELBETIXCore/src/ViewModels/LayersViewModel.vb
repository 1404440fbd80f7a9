
' Keeps the ordered list of layers for one editor window and keeps three things in step: the
' LayersCollection, each layer's LayerPosition text, and the order of the child elements in the
' fields container Grid. When layers are moved, the collection index is taken to match the child
' index in that Grid. Selecting a layer shows it, remembers it in SelectedLayerForScreen and hides
' every layer after it in the collection. Add, delete and move operations change the selection as
' part of their work, so they also change which layers are shown.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Collections.ObjectModel
Imports System.Windows.Ink
Imports SELBETIX.Core.CommandForBinding


Namespace ViewModels
  ''' <summary>
  ''' Layers viewModel class
  ''' </summary>
  Public Class LayersViewModel
    Inherits BaseViewModel

#Region "Variable"
    Private _editorFieldsContainer As Grid
    ''' <summary>
    ''' Instance of editor window
    ''' </summary>
    Private _selectedEditorWindow As Windows.IEditorWindow
    ''' <summary>
    ''' Collection of layers
    ''' </summary>
    Private _layersCollection As ObservableCollection(Of LayerViewModel)
    ''' <summary>
    ''' vaiable layer
    ''' </summary>
    Private _selectedLayer As LayerViewModel
    Private _mainVM As MainViewModel

    Private _addLayerCommand As System.Windows.Input.ICommand
    Private _moveLeftCommand As System.Windows.Input.ICommand
    Private _moveRightCommand As System.Windows.Input.ICommand
#End Region


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByVal editorWindow As Windows.IEditorWindow, ByVal edLayer As Windows.IEditorLayer, edFieldsContainer As Grid)
      ' The first layer is selected before the collection exists. HideLayers then sees Nothing and
      ' does nothing, so this order does no harm. The position is set to "0" before the layer is
      ' added.
      Me.SelectedLayer = New LayerViewModel(Me, edLayer)
      Me.LayersCollection = New ObservableCollection(Of LayerViewModel)
      Me.SelectedLayer.LayerPosition = String.Format("{0}", 0)
      Me.LayersCollection.Add(Me.SelectedLayer)
      _selectedEditorWindow = editorWindow
      _editorFieldsContainer = edFieldsContainer

    End Sub


#Region "Public Properies"
    ''' <summary>
    ''' Main view model
    ''' </summary>
    ''' <returns>return MainViewModel</returns>
    Public Property MainVM() As MainViewModel
      Get
        Return _mainVM
      End Get
      Set(ByVal value As MainViewModel)
        _mainVM = value
        NotifyPropertyChanged("MainVM")

      End Set
    End Property
    ''' <summary>
    ''' property to get instance of ediWindow
    ''' </summary>
    ''' <returns>return editorWidow</returns>
    Public Property SelectedEditorWindow() As Windows.IEditorWindow
      Get
        Return _selectedEditorWindow
      End Get
      Set(ByVal value As Windows.IEditorWindow)
        ' Only the field changes here; the layers collection still describes the layers built
        ' earlier.
        _selectedEditorWindow = value
        NotifyPropertyChanged("SelectedEditorWindow")

      End Set
    End Property
    ''' <summary>
    ''' Property of layer collection
    ''' </summary>
    ''' <value>observe collection of layerVM</value>
    ''' <returns>return observe collection of layerVM</returns>
    Public Property LayersCollection() As ObservableCollection(Of LayerViewModel)
      Get
        Return _layersCollection
      End Get
      Set(ByVal value As ObservableCollection(Of LayerViewModel))
        _layersCollection = value
        NotifyPropertyChanged("LayersCollection")
      End Set
    End Property
    ''' <summary>
    ''' Property of slected layer
    ''' </summary>
    ''' <value>Instance of VM</value>
    ''' <returns>return instance of VM</returns>
    Public Property SelectedLayer() As LayerViewModel
      Get
        Return _selectedLayer
      End Get
      Set(ByVal value As LayerViewModel)
        ' Setting Nothing clears only SelectedLayer. SelectedLayerForScreen keeps the last real
        ' selection so it can be restored later.
        _selectedLayer = value
        If Not value Is Nothing Then
          _selectedLayer.ShowLayer()
          Me.SelectedLayerForScreen = _selectedLayer

          ' Runs after SelectedLayerForScreen is set and hides only layers after the new
          ' selection. Layers before it are neither shown nor hidden here.
          Me.HideLayers()

        End If
        NotifyPropertyChanged("SelectedLayer")
      End Set
    End Property
    Private f_selectecLeyer As LayerViewModel
    Public Property SelectedLayerForScreen() As LayerViewModel
      Get
        Return f_selectecLeyer
      End Get
      Set(ByVal value As LayerViewModel)
        f_selectecLeyer = value
        NotifyPropertyChanged("SelectedLayerForScreen")

      End Set
    End Property


#End Region

#Region "Delegate Commands Initialisers"
    ''' <summary>
    ''' Getter of Add layer command
    ''' </summary>
    ''' <returns>Icommand instance, implements Delegate command pattern</returns>
    Public ReadOnly Property AddLayerCommand() As System.Windows.Input.ICommand
      Get
        If _addLayerCommand Is Nothing Then
          _addLayerCommand = New DelegateCommand(Of Object)(AddressOf OnAddLayerClick)
        End If
        Return _addLayerCommand
      End Get
    End Property
    ''' <summary>
    ''' Getter of Move left command
    ''' </summary>
    ''' <returns>Icommand instance, implements Delegate command pattern</returns>
    Public ReadOnly Property MoveLeftCommand() As System.Windows.Input.ICommand
      Get
        If _moveLeftCommand Is Nothing Then
          _moveLeftCommand = New DelegateCommand(Of Object)(AddressOf OnMoveLeftClick)
        End If
        Return _moveLeftCommand
      End Get
    End Property
    ''' <summary>
    ''' Getter of Move right command
    ''' </summary>
    ''' <returns>Icommand instance, implements Delegate command pattern</returns>
    Public ReadOnly Property MoveRightCommand() As System.Windows.Input.ICommand
      Get
        If _moveRightCommand Is Nothing Then
          _moveRightCommand = New DelegateCommand(Of Object)(AddressOf OnMoveRightClick)
        End If
        Return _moveRightCommand
      End Get
    End Property
#End Region
    ''' <summary>
    ''' Delete layer when you click to delete Layer button
    ''' </summary>
    ''' <param name="layer">layerVM - layer to delete</param>
    Public Sub DeleteLayer(ByVal layer As LayerViewModel)
      ' A layer not in the collection gives -1, and RemoveAt(-1) below then throws
      ' ArgumentOutOfRangeException.
      Dim layer_index As Integer = Me.LayersCollection.IndexOf(layer)

      ' The new selection is chosen while the layer is still in the list. Example with three
      ' layers: deleting index 0 selects the layer at index 1. Deleting index 2, the last, takes
      ' the Else branch and clears both selections.
      If layer_index < (Me.LayersCollection.Count - 1) Then
        Me.SelectedLayer = Me.LayersCollection(layer_index + 1)
      ElseIf Not layer_index = Me.LayersCollection.Count - 1 Then
        Me.SelectedLayer = Me.LayersCollection(layer_index - 1)
      Else
        Me.SelectedLayer = Nothing
        Me.SelectedLayerForScreen = Nothing
      End If

      Me.LayersCollection.RemoveAt(layer_index)

      ' Every layer after the gap moves down by one. Example: positions "0","1","2" with index 0
      ' removed become "0","1".
      For i = layer_index To LayersCollection.Count - 1
        LayersCollection(i).LayerPosition = String.Format("{0}", Convert.ToInt32(LayersCollection(i).LayerPosition) - 1)
      Next

      ' Clears only this method's ByVal copy; the caller's reference is not changed.
      layer = Nothing
    End Sub
    Public Sub DeleteLayer(ByVal position As Integer)


      ' The position argument is not read. This overload always removes the last layer and returns
      ' when the list is empty.
      Dim layer_index As Integer = Me.LayersCollection.Count - 1
      If layer_index < 0 Then Return
      Dim layer As LayerViewModel = Me.LayersCollection(layer_index)


      ' Because layer_index is always Count - 1 here, the Else branch runs and both selections are
      ' cleared. Unlike the other overload, the editor window's DeleteLayer is not called.
      If layer_index < (Me.LayersCollection.Count - 1) Then
        Me.SelectedLayer = Me.LayersCollection(layer_index + 1)
      ElseIf Not layer_index = Me.LayersCollection.Count - 1 Then
        Me.SelectedLayer = Me.LayersCollection(layer_index - 1)
      Else
        Me.SelectedLayer = Nothing
        Me.SelectedLayerForScreen = Nothing
      End If

      Me.LayersCollection.RemoveAt(layer_index)

      ' Starts at the new Count, so the loop runs zero times.
      For i = layer_index To LayersCollection.Count - 1
        LayersCollection(i).LayerPosition = String.Format("{0}", Convert.ToInt32(LayersCollection(i).LayerPosition) - 1)
      Next

      layer = Nothing

    End Sub

#Region "Private Commands functions"
    ''' <summary>
    ''' Add new layer when you click to add Layer button
    ''' </summary>
    Private Sub OnAddLayerClick(ByVal p As Object)
      _selectedEditorWindow.LayerAdded = True
      Dim newLayer As Windows.IEditorLayer = _selectedEditorWindow.AddLayer
      Dim drwCanvas As DrawToolsLib.DrawingCanvas = newLayer.DrawCanvas()
      ' Selected before it is added to the collection, so HideLayers finds index -1 and hides
      ' nothing. The position is written after Add, so Count - 1 is the new layer's index.
      Me.SelectedLayer = New LayerViewModel(Me, newLayer)


      Me.LayersCollection.Add(Me.SelectedLayer)
      Me.SelectedLayer.LayerPosition = String.Format("{0}", Me.LayersCollection.Count - 1)
      ' While LayerAdded is set, the window turns this push into its one AddLayerAction undo step.
      _selectedEditorWindow.AddTopAction(New Actions.MenuActions.AddLayerAction)

    End Sub
    ''' <summary>
    ''' Move layer left when you click to move left button
    ''' </summary>
    Private Sub OnMoveLeftClick(ByVal p As Object)
      If Not Me.LayersCollection Is Nothing AndAlso Me.LayersCollection.Count > 0 Then
        Dim index As Integer = Me.LayersCollection.IndexOf(Me.SelectedLayer)

        ' Positions stay with the slot, not with the layer. The two layers swap places and each
        ' takes the other's old position text.
        If index <> -1 Then
          If index - 1 >= 0 Then
            ' Clearing the selection first keeps the setter from showing or hiding layers while
            ' the collection is half swapped. Reselecting afterwards shows the moved layer and
            ' hides every layer after it, including the one it passed.
            Me.SelectedLayer = Nothing
            Dim tempPosition As String = Me.LayersCollection(index - 1).LayerPosition
            Dim currentPosition As String = Me.LayersCollection(index).LayerPosition
            Dim layer As LayerViewModel = Me.LayersCollection(index - 1)

            Me.LayersCollection(index - 1) = Me.LayersCollection(index)
            Me.LayersCollection(index - 1).LayerPosition = tempPosition

            Me.LayersCollection(index) = layer
            Me.LayersCollection(index).LayerPosition = currentPosition

            Me.SelectedLayer = Me.LayersCollection(index - 1)


            ' The Grid children are swapped at the same indices. Example at index 2: the selected
            ' element is removed and inserted at 1, which pushes the neighbour to 2. Removing the
            ' neighbour and reinserting it at 2 leaves it there.
            Dim neighbourElement As UIElement = _editorFieldsContainer.Children(index - 1)
            Dim selectedElement As UIElement = _editorFieldsContainer.Children(index)

            _editorFieldsContainer.Children.Remove(selectedElement)
            _editorFieldsContainer.Children.Insert(index - 1, selectedElement)

            _editorFieldsContainer.Children.Remove(neighbourElement)
            _editorFieldsContainer.Children.Insert(index, neighbourElement)
          End If
        End If
      End If
    End Sub
    ''' <summary>
    ''' Move layer right when you click to move right button
    ''' </summary>
    Private Sub OnMoveRightClick(ByVal p As Object)
      If Not Me.LayersCollection Is Nothing AndAlso Me.LayersCollection.Count > 0 Then
        Dim index As Integer = Me.LayersCollection.IndexOf(Me.SelectedLayer)

        If index <> -1 Then
          If index + 1 < Me.LayersCollection.Count Then
            ' Mirrors the left move. After the swap the selection sits at index + 1, and the
            ' neighbour now in front of it keeps its current visibility, staying hidden if an
            ' earlier selection hid it.
            Me.SelectedLayer = Nothing
            Dim tempPosition As String = Me.LayersCollection(index + 1).LayerPosition
            Dim currentPosition As String = Me.LayersCollection(index).LayerPosition
            Dim layer As LayerViewModel = Me.LayersCollection(index + 1)

            Me.LayersCollection(index + 1) = Me.LayersCollection(index)
            Me.LayersCollection(index + 1).LayerPosition = tempPosition

            Me.LayersCollection(index) = layer
            Me.LayersCollection(index).LayerPosition = currentPosition

            Me.SelectedLayer = Me.LayersCollection(index + 1)


            Dim neighbourElement As UIElement = _editorFieldsContainer.Children(index + 1)
            Dim selectedElement As UIElement = _editorFieldsContainer.Children(index)

            _editorFieldsContainer.Children.Remove(selectedElement)
            _editorFieldsContainer.Children.Insert(index + 1, selectedElement)

            _editorFieldsContainer.Children.Remove(neighbourElement)
            _editorFieldsContainer.Children.Insert(index, neighbourElement)
          End If
        End If
      End If
    End Sub

#End Region

#Region "Private Functions"
    ''' <summary>
    ''' Hide layers that under top layer
    ''' </summary>
    Private Sub HideLayers()
      If Not Me.LayersCollection Is Nothing AndAlso Me.LayersCollection.Count > 0 Then
        Dim index As Integer = Me.LayersCollection.IndexOf(Me.SelectedLayer)

        If index <> -1 Then
          If index + 1 < Me.LayersCollection.Count Then
            ' Example with four layers and the selection at index 1: layers 2 and 3 are hidden,
            ' and layer 0 keeps whatever visibility it had.
            For i = index + 1 To Me.LayersCollection.Count - 1
              Me.LayersCollection(i).HideLayer()
            Next
          End If
        End If
      End If
    End Sub

#End Region

    ''' <summary>
    ''' Follows the same steps as the add button but hands the new editor layer back to the caller.
    ''' </summary>
    Public Function AddLayer() As Windows.IEditorLayer


      _selectedEditorWindow.LayerAdded = True
      Dim newLayer As Windows.IEditorLayer = _selectedEditorWindow.AddLayer
      Dim drwCanvas As DrawToolsLib.DrawingCanvas = newLayer.DrawCanvas()
      Me.SelectedLayer = New LayerViewModel(Me, newLayer)

      Me.LayersCollection.Add(Me.SelectedLayer)
      Me.SelectedLayer.LayerPosition = String.Format("{0}", Me.LayersCollection.Count - 1)
      _selectedEditorWindow.AddTopAction(New Actions.MenuActions.AddLayerAction)

      Return newLayer
    End Function

    ''' <summary>
    ''' Adds an existing editor layer instead of creating one. Unlike the other two add paths it
    ''' pushes no AddLayerAction, even though LayerAdded is set.
    ''' </summary>
    Public Sub AddLayer(ByVal layer As Windows.IEditorLayer)
      _selectedEditorWindow.LayerAdded = True

      _selectedEditorWindow.AddLayer(layer)
      Dim drwCanvas As DrawToolsLib.DrawingCanvas = layer.DrawCanvas()
      Me.SelectedLayer = New LayerViewModel(Me, layer)

      Me.LayersCollection.Add(Me.SelectedLayer)
      Me.SelectedLayer.LayerPosition = String.Format("{0}", Me.LayersCollection.Count - 1)

    End Sub

  End Class
End Namespace
