Imports System.Collections.ObjectModel

Namespace ViewModels.ToolsModels
''' <summary>
''' Holds the items of a combined scene. The order of ModelsList is the scene order, and MoveFront
''' and MoveBack shift it.
''' </summary>
Public Class CombineModel : Inherits BaseViewModel
    Public PastleModel As CombineModelInstance
    Public PastleGraphic As DrawToolsLib.GraphicsBase
#Region "Fields"
    Private f_ModelsList As New ObservableCollection(Of CombineModelInstance)
    Private f_CanExecuteUndo As Boolean = False
    Private f_CanExecuteRedo As Boolean = False
    Private f_currentModelName As String
    Private f_SelectedModel As CombineModelInstance
#End Region
    Public Sub SelectAll()
        For Each item In ModelsList
            item.IsSelected = True
        Next
    End Sub
    Public Sub UnselectAll()
        For Each item In ModelsList
            item.IsSelected = False
        Next
    End Sub
    ''' <summary>
    ''' Clears the existing collection in place, so bindings to it see the removal. The ModelsList
    ''' setter is needed only to swap in a whole new collection.
    ''' </summary>
    Public Sub DeleteAll()
        ModelsList.Clear()
    End Sub
    ''' <summary>
    ''' The position of the model's graphic on the combine canvas, which holds the models in the
    ''' reverse of the list's order: the first of three models is graphic 2.
    ''' </summary>
    Public Function CanvasIndexOf(ByVal model As CombineModelInstance) As Integer
        Return ModelsList.Count - 1 - ModelsList.IndexOf(model)
    End Function
    ''' <summary>
    ''' Moves the selected items to the start of the list, in their order, as the canvas moves the
    ''' selection to the front.
    ''' </summary>
    Public Sub MoveFront()
        Dim NewSelected As New List(Of CombineModelInstance)
        For i As Integer = 0 To ModelsList.Count - 1
            If ModelsList(i).IsSelected Then
                Dim temp As CombineModelInstance = ModelsList(i)
                ModelsList.RemoveAt(i)
                ModelsList.Insert(NewSelected.Count, temp)
                ' Cleared during the loop so the moved item is not taken as selected again. All
                ' moved items are selected again after the loop.
                temp.IsSelected = False
                NewSelected.Add(temp)
            End If
        Next
        For Each item As CombineModelInstance In NewSelected
            item.IsSelected = True
        Next
    End Sub
    ''' <summary>
    ''' Moves the selected items to the end of the list, in their order, as the canvas moves the
    ''' selection to the back. The loop runs downward, so each item goes in before those already moved.
    ''' </summary>
    Public Sub MoveBack()
        Dim NewSelected As New List(Of CombineModelInstance)
        For i As Integer = ModelsList.Count - 1 To 0 Step -1
            If ModelsList(i).IsSelected Then
                Dim temp As CombineModelInstance = ModelsList(i)
                ModelsList.RemoveAt(i)
                ModelsList.Insert(ModelsList.Count - NewSelected.Count, temp)
                ' Cleared during the loop; all moved items are selected again after the loop.
                temp.IsSelected = False
                NewSelected.Add(temp)
            End If
        Next
        For Each item As CombineModelInstance In NewSelected
            item.IsSelected = True
        Next
    End Sub
    Public Event ApplyContextMenuActionEvent As EventHandler

    ''' <summary>
    ''' Handlers receive the boxed index as the sender argument, not this model.
    ''' </summary>
    Public Sub ApplyContextMenuAction(ByVal index As Integer)
        RaiseEvent ApplyContextMenuActionEvent(index, EventArgs.Empty)
    End Sub

    Public Property ModelsList As ObservableCollection(Of CombineModelInstance)
        Get
            Return f_ModelsList
        End Get
        Set(ByVal value As ObservableCollection(Of CombineModelInstance))
            f_ModelsList = value
            NotifyPropertyChanged("ModelsList")
        End Set
    End Property

    Public Property CanExecuteUndo As Boolean
        Get
            Return f_CanExecuteUndo
        End Get
        Set(ByVal value As Boolean)
            f_CanExecuteUndo = value
            NotifyPropertyChanged("CanExecuteUndo")
        End Set
    End Property

    Public Property CanExecuteRedo As Boolean
        Get
            Return f_CanExecuteRedo
        End Get
        Set(ByVal value As Boolean)
            f_CanExecuteRedo = value
            NotifyPropertyChanged("CanExecuteRedo")
        End Set
    End Property

    Public Property CurrentModelName As String
        Get
            Return f_currentModelName
        End Get
        Set(ByVal value As String)
            ' Unlike the other properties here, setting this raises no PropertyChanged.
            f_currentModelName = value
        End Set
    End Property

    Public Property SelectedModel As CombineModelInstance
        Get
            Return f_SelectedModel
        End Get
        Set(ByVal value As CombineModelInstance)
            f_SelectedModel = value
            NotifyPropertyChanged("SelectedModel")
        End Set
    End Property
End Class
End Namespace
