Imports System.Windows.Controls
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
	''' <summary>
	''' Represents the state of the text field with a parent container on ImageEditorWindow
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> Public Class EditorWindowWithContainerState
		Inherits EditorWindowState

		''' <summary>
		''' Canvas that contains the shape
		''' </summary>
		''' <remarks></remarks>
		Property FieldContainer As Canvas

		''' <summary>
		''' Makes copy of current state
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy() As IActionState
			' Copy(Nothing) is overridable, so a subclass that overrides Copy(stateObj) still gets
			' an instance of its own type from this call.
			Return Copy(Nothing)
		End Function


		''' <summary>
		''' Makes copy of current state
		''' </summary>
		''' <param name="stateObj">Object for inner copying (using in child classes)</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy(ByVal stateObj As IActionState) As IActionState

			' A subclass passes its own instance so this level only fills its fields; a stateObj
			' of another type fails the CType cast. FieldContainer goes through
			' GlobExtensions.CloneElement rather than being shared.
			If stateObj Is Nothing Then
				stateObj = New EditorWindowWithContainerState
			End If

			'Parent copy
			MyBase.Copy(stateObj)

			'Current copy
			CType(stateObj, EditorWindowWithContainerState).FieldContainer = GlobExtensions.CloneElement(Of Canvas)(Me.FieldContainer)

			Return CType(stateObj, EditorWindowWithContainerState)

		End Function
	End Class
End Namespace
