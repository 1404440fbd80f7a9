Imports SELBETIX.Core.Shapes
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
	''' <summary>
	''' Represents the state of the rectangle
	''' </summary>
	''' <remarks></remarks>
	<Serializable()> Public Class RectangleState
		Inherits CurrentShapeState

		''' <summary>
		''' The getter returns f_shape, which only RectangleObject sets here; the setter sends the
		''' value to the base property instead.
		''' </summary>
		Public Overloads Overrides Property ShapeObject() As Shape
			Get
				Return f_shape
			End Get
			Set(ByVal Value As Shape)
				MyBase.ShapeObject = value
			End Set
		End Property

		Public Property RectangleObject() As RectangleShape
			Get
				Return f_shape
			End Get
			Set(ByVal Value As RectangleShape)
				f_shape = Value
			End Set
		End Property
		''' <summary>
		''' Copy assigns this field as is, not through GlobExtensions.CloneElement.
		''' </summary>
		Private f_shape As RectangleShape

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

			' A subclass passes its own instance; any other type fails the CType cast.
			If stateObj Is Nothing Then
				stateObj = New RectangleState
			End If

			'Parent copy
			MyBase.Copy(stateObj)

			'Current copy
			CType(stateObj, RectangleState).RectangleObject = Me.f_shape

			Return CType(stateObj, RectangleState)

		End Function
	End Class
End Namespace
