Imports System.Windows
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports SELBETIX.Core.ViewModels

''' <summary>
''' Redo and Undo do nothing unless overridden, and Name is Nothing unless overridden.
''' </summary>
Public Class BaseCombineAction

	Public Overridable Sub Redo()

	End Sub

	Public Overridable Sub Undo()

	End Sub

	Public Overridable ReadOnly Property Name As String

End Class

Public Class CombineMoveAction
	Inherits BaseCombineAction

	Public Property ModelList As New List(Of CombineModelInstance)
	Public Property Delta As Point

	Public Sub New()

	End Sub

	Public Sub New(newModel As List(Of CombineModelInstance), d As Point)
		ModelList = newModel
		Delta = d
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "MoveComand"
		End Get
	End Property


End Class

Public Class CombineFlipAction
	Inherits BaseCombineAction

	Public Property ModelList As New List(Of CombineModelInstance)
	Public Property FlipValue As Point
	Public Sub New()

	End Sub

	Public Sub New(newModel As List(Of CombineModelInstance), flip As Point)
		FlipValue = flip
		ModelList = newModel
	End Sub

	Public Overrides Sub Redo()
		For Each objeto As CombineModelInstance In ModelList
			' Multiplies each axis; with FlipValue (-1, 1) a scale of (2, 3) becomes (-2, 3).
			objeto.ModelScale = New Point(objeto.ModelScale.X * FlipValue.X, objeto.ModelScale.Y * FlipValue.Y)
		Next
	End Sub

	Public Overrides Sub Undo()
		For Each objeto As CombineModelInstance In ModelList
			' Undo repeats the Redo multiplication. This restores the scale when each
			' FlipValue component is 1 or -1: (-2, 3) times (-1, 1) gives (2, 3).
			objeto.ModelScale = New Point(objeto.ModelScale.X * FlipValue.X, objeto.ModelScale.Y * FlipValue.Y)
		Next
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "FlipComand"
		End Get
	End Property


End Class

Public Class CombineAddAction
	Inherits BaseCombineAction

	Public Property ModelList As New List(Of CombineModelInstance)
	Public Sub New()

	End Sub

	Public Sub New(newModel As List(Of CombineModelInstance))
		ModelList = newModel
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "AddComand"
		End Get
	End Property

	Public Overrides Sub Redo()
		For Each objeto As CombineModelInstance In ModelList
			' Inserts in ModelList order at the front of the shared ModelsList, where OpenModel
			' and PasteAction put new models, to mirror the graphics added at the canvas end.
			GlobalDrawingState.CombineModelSettings.ModelsList.Insert(0, objeto)
		Next
	End Sub

	Public Overrides Sub Undo()
		For Each objeto As CombineModelInstance In ModelList
			GlobalDrawingState.CombineModelSettings.ModelsList.Remove(objeto)
		Next
	End Sub


End Class

Public Class CombineDeleteAction
	Inherits BaseCombineAction

	Public Property ModelList As New List(Of CombineModelInstance)
	Public Sub New()

	End Sub

	Public Sub New(newModel As List(Of CombineModelInstance))
		ModelList = newModel
		' Each model keeps its canvas position from before the delete (the list runs in reverse
		' canvas order), where Undo puts it back.
		For Each objeto As CombineModelInstance In ModelList
			objeto.Index = GlobalDrawingState.CombineModelSettings.CanvasIndexOf(objeto)
		Next
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "DeleteComand"
		End Get
	End Property

	Public Overrides Sub Redo()
		For Each objeto As CombineModelInstance In ModelList
			GlobalDrawingState.CombineModelSettings.ModelsList.Remove(objeto)
		Next
	End Sub

	Public Overrides Sub Undo()
		For Each objeto As CombineModelInstance In ModelList.OrderBy(Function(m) m.Index)
			' Position counts from the end of the list: with 5 models and Index 2 the item
			' goes in at position 3. Rising Index keeps the result between 0 and Count.
			GlobalDrawingState.CombineModelSettings.ModelsList.Insert(GlobalDrawingState.CombineModelSettings.ModelsList.Count - objeto.Index, objeto)
			' Restored models come back selected.
			objeto.IsSelected = True
		Next
	End Sub


End Class

Public Class CombineMoveBackAction
	Inherits BaseCombineAction

	Public Property ModelList As New List(Of CombineModelInstance)
	' The canvas position of each model before the move, where Undo puts it back.
	Public Property Positions As New Dictionary(Of CombineModelInstance, Integer)
	Public Sub New()

	End Sub

	Public Sub New(newModel As List(Of CombineModelInstance))
		ModelList = newModel
		For Each objeto As CombineModelInstance In ModelList
			Positions(objeto) = GlobalDrawingState.CombineModelSettings.CanvasIndexOf(objeto)
		Next
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "MoveBackComand"
		End Get
	End Property


End Class

Public Class CombineMoveFrontAction
	Inherits BaseCombineAction

	Public Property ModelList As New List(Of CombineModelInstance)
	' The canvas position of each model before the move, where Undo puts it back.
	Public Property Positions As New Dictionary(Of CombineModelInstance, Integer)
	Public Sub New()

	End Sub

	Public Sub New(newModel As List(Of CombineModelInstance))
		ModelList = newModel
		For Each objeto As CombineModelInstance In ModelList
			Positions(objeto) = GlobalDrawingState.CombineModelSettings.CanvasIndexOf(objeto)
		Next
	End Sub

	Public Overrides ReadOnly Property Name As String
		Get
			Return "MoveFrontComand"
		End Get
	End Property


End Class

''' <summary>
''' Both lists act as stacks, with the last entry as the top.
''' </summary>
Public Class CombineCommandManager
	Inherits BaseViewModel

	Public Property UndoCommanStack As New List(Of BaseCombineAction)
	Public Property RedoCommanStack As New List(Of BaseCombineAction)

	''' <summary>
	''' Pushes the action without running it and empties the redo stack.
	''' </summary>
	Public Sub AddAction(action As BaseCombineAction)
		UndoCommanStack.Add(action)
		ClearRedo()
		NotifyPropertyChanged("CanExecuteUndo")
		GlobalDrawingState.CombineModelSettings.CanExecuteUndo = CanExecuteUndo
	End Sub

	''' <summary>
	''' Empties the redo stack, as any new step does, so nothing undone before it can be redone.
	''' </summary>
	Public Sub ClearRedo()
		RedoCommanStack.Clear()
		NotifyPropertyChanged("CanExecuteRedo")
		GlobalDrawingState.CombineModelSettings.CanExecuteRedo = CanExecuteRedo
	End Sub

	''' <summary>
	''' Only moves the top entry to the redo stack and returns it; the caller runs its Undo.
	''' Throws when the undo stack is empty, so check CanExecuteUndo first.
	''' </summary>
	Public Function ExecuteUndo() As BaseCombineAction
		Dim objeto As BaseCombineAction = UndoCommanStack(UndoCount - 1)
		RedoCommanStack.Add(objeto)
		' Remove drops the first equal entry. If one action object sits in the stack twice,
		' the earlier entry goes and the top one stays.
		UndoCommanStack.Remove(objeto)
		NotifyPropertyChanged("CanExecuteUndo")
		NotifyPropertyChanged("CanExecuteRedo")
		GlobalDrawingState.CombineModelSettings.CanExecuteRedo = CanExecuteRedo
		GlobalDrawingState.CombineModelSettings.CanExecuteUndo = CanExecuteUndo
		Return objeto
	End Function

	''' <summary>
	''' Mirror of ExecuteUndo; throws when the redo stack is empty.
	''' </summary>
	Public Function ExecuteRedo() As BaseCombineAction
		Dim objeto As BaseCombineAction = RedoCommanStack(RedoCount - 1)
		UndoCommanStack.Add(objeto)
		RedoCommanStack.Remove(objeto)
		NotifyPropertyChanged("CanExecuteUndo")
		NotifyPropertyChanged("CanExecuteRedo")
		GlobalDrawingState.CombineModelSettings.CanExecuteRedo = CanExecuteRedo
		GlobalDrawingState.CombineModelSettings.CanExecuteUndo = CanExecuteUndo
		Return objeto
	End Function

	Public ReadOnly Property UndoCount As Integer
		Get
			Return UndoCommanStack.Count
		End Get
	End Property

	Public ReadOnly Property RedoCount As Integer
		Get
			Return RedoCommanStack.Count
		End Get
	End Property


	Public ReadOnly Property CanExecuteUndo As Boolean
		Get
			Return UndoCount > 0
		End Get
	End Property

	Public ReadOnly Property CanExecuteRedo As Boolean
		Get
			Return RedoCount > 0
		End Get
	End Property

End Class
