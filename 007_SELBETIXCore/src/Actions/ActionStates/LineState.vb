Imports SELBETIX.Core.Shapes
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
	''' <summary>
	''' Represents the state of the line
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> Public Class LineState
		Inherits CurrentShapeState

		''' <summary>
		''' The getter returns f_shape, which only LineObject sets here; the setter goes to the base
		''' property instead.
		''' </summary>
		Public Overloads Overrides Property ShapeObject() As Shape
			Get
				Return f_shape
			End Get
			Set(ByVal Value As Shape)
				MyBase.ShapeObject = value
			End Set
		End Property

		Public Property LineObject() As LineShape
			Get
				Return f_shape
			End Get
			Set(ByVal Value As LineShape)
				f_shape = Value
			End Set
		End Property
		''' <summary>
		''' Copy assigns this field as is rather than through GlobExtensions.CloneElement.
		''' </summary>
		Private f_shape As LineShape

		''' <summary>
		''' Makes copy of current ActionState
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy() As IActionState
			Return Copy(Nothing)
		End Function


		''' <summary>
		''' Makes copy of current ActionState
		''' </summary>
		''' <param name="stateObj">Object for inner copying (using in child classes)</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Overrides Function Copy(ByVal stateObj As IActionState) As IActionState

			' A subclass passes its own instance; any other type fails the CType cast.
			If stateObj Is Nothing Then
				stateObj = New LineState
			End If

			'Parent copy
			MyBase.Copy(stateObj)

			'Current copy
			CType(stateObj, LineState).LineObject = Me.f_shape

			Return CType(stateObj, LineState)

		End Function

	End Class

End Namespace
