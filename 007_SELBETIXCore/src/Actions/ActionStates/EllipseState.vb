Imports SELBETIX.Core.Shapes
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
    ''' <summary>
    ''' Represents the state of the ellipse
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class EllipseState
        Inherits CurrentShapeState

        ''' <summary>
        ''' The getter reads f_shape, which only EllipseObject sets in this class; the setter hands
        ''' the value to the base property instead.
        ''' </summary>
        Public Overloads Overrides Property ShapeObject() As Shape
            Get
                Return f_shape
            End Get
            Set(ByVal value As Shape)
                MyBase.ShapeObject = value
            End Set
        End Property

        Public Property EllipseObject() As EllipseShape
            Get
                Return f_shape
            End Get
            Set(ByVal value As EllipseShape)
                f_shape = value
            End Set
        End Property
        ''' <summary>
        ''' Copy assigns this field as is; it is not passed through GlobExtensions.CloneElement.
        ''' </summary>
        Private f_shape As EllipseShape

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

            ' A subclass passes its own instance so the base fills inherited fields first; a
            ' stateObj of another type fails the CType cast.
            If stateObj Is Nothing Then
                stateObj = New EllipseState
            End If

            'Parent copy
            MyBase.Copy(stateObj)

            'Current copy
            CType(stateObj, EllipseState).EllipseObject = Me.f_shape

            Return CType(stateObj, EllipseState)

        End Function
    End Class
End Namespace
