Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
	''' <summary>
	''' Represents the state of the Transform type of actions
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> Public Class TransformEditorWindowState
		Inherits EditorWindowState

		''' <summary>
		''' Zoom factor
		''' </summary>
		''' <remarks></remarks>
		Property ZoomFactor As Double

		''' <summary>
		''' Zoom type
		''' </summary>
		''' <remarks></remarks>
		Property ZoomType As ActionGenerals.ZoomType

		''' <summary>
		''' Makes copy of current state
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy() As IActionState
			Return Copy(Nothing)
		End Function


		''' <summary>
		''' Makes copy of current state
		''' </summary>
		''' <param name="stateObj">Object for inner copying (using in child classes)</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy(ByVal stateObj As IActionState) As IActionState

			' A subclass passes its own instance so the base fills inherited fields first; any
			' other type fails the CType cast.
			If stateObj Is Nothing Then
				stateObj = New TransformEditorWindowState
			End If

			'Parent copy
			MyBase.Copy(stateObj)

			'Current copy
			CType(stateObj, TransformEditorWindowState).ZoomFactor = Me.ZoomFactor
			' ZoomFactor and ZoomType are value types, so the copy does not follow later zoom
			' changes on this state.
			CType(stateObj, TransformEditorWindowState).ZoomType = Me.ZoomType

			Return CType(stateObj, TransformEditorWindowState)

		End Function
	End Class
End Namespace
