Imports System.Windows.Controls

Namespace Actions.ActionStates
	<Serializable()> Public Class ModelSettingsState
		Inherits AdditionalPanelWithExpanderState

		''' <summary>
		''' The parameterless overload passes Nothing, so the other overload creates and fills a new
		''' ModelSettingsState.
		''' </summary>
		Public Overrides Function Copy() As IActionState
			Return Copy(Nothing)
		End Function

		Property ModelName As String
		Property WindowsContainer As Canvas

		Public Overrides Function Copy(stateObj As IActionState) As IActionState
			' A caller-supplied target must be a ModelSettingsState, or the CType casts below
			' throw InvalidCastException.
			If stateObj Is Nothing Then
				stateObj = New ModelSettingsState
			End If

			' The base class fills its inherited state into the same target before this class adds
			' its two properties.
			MyBase.Copy(stateObj)

			CType(stateObj, ModelSettingsState).ModelName = Me.ModelName
			' WindowsContainer goes through GlobExtensions.CloneElement. ModelName is a string,
			' which is immutable, so plain assignment suffices.
			CType(stateObj, ModelSettingsState).WindowsContainer = GlobExtensions.CloneElement(Of Canvas)(Me.WindowsContainer)

			Return CType(stateObj, ModelSettingsState)

		End Function
	End Class

End Namespace
