' Holds an editor window state plus a move-step count; copying fills the base fields first, then
' the count, on one target object.
Imports SELBETIX.Core.ImageEditor
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
	<Serializable()> Public Class ExecuteActionState
		Inherits EditorWindowState

		Public Property MoveStepsCount As Integer

		''' <summary>
		''' Makes copy of current state
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy() As IActionState
			Return Copy(Nothing)
		End Function

		Public Overrides Function Copy(ByVal stateObj As IActionState) As IActionState

			' Nothing means a top-level copy; a derived class passes its own instance so every
			' level fills one object.
			If stateObj Is Nothing Then
				stateObj = New ExecuteActionState
			End If

			MyBase.Copy(stateObj)

			CType(stateObj, ExecuteActionState).MoveStepsCount = Me.MoveStepsCount

			Return CType(stateObj, ExecuteActionState)

		End Function
	End Class

End Namespace
