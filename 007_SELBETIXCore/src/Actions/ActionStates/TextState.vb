Imports System.Windows.Controls
Imports System.Windows
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions.ActionStates
    ''' <summary>
    ''' Represents the state of the text field
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class TextState
        Inherits EditorWindowState

        ''' <summary>
        ''' Edit box, that contains text and its button
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Text() As TextBox
            Get
                Return f_text
            End Get
            Set(ByVal value As TextBox)
                f_text = value
            End Set
        End Property
        Private f_text As TextBox

        ''' <summary>
        ''' Point, where the edit box was placed
        ''' </summary>
        ''' <remarks></remarks>
        Public Property StartPoint() As Point
            Get
                Return f_startpoint
            End Get
            Set(ByVal value As Point)
                f_startpoint = value
            End Set
        End Property
        Private f_startpoint As Point

        ''' <summary>
        ''' Parent canvas for edit box
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CanvasField() As Canvas
            Get
                Return f_Canvas
            End Get
            Set(ByVal value As Canvas)
                f_Canvas = value
            End Set
        End Property
        Private f_Canvas As Canvas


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

            ' A subclass passes its own instance so the base fills inherited fields first; another
            ' type fails the CType cast.
            If stateObj Is Nothing Then
                stateObj = New TextState
            End If

            'Parent copy
            MyBase.Copy(stateObj)

            'Current copy
            CType(stateObj, TextState).Text = GlobExtensions.CloneElement(Of TextBox)(Me.f_text)
            ' Point is a structure, so StartPoint is copied by value.
            CType(stateObj, TextState).StartPoint = Me.f_startpoint
            ' The parent canvas is assigned as is, while the TextBox above goes through
            ' GlobExtensions.CloneElement. Both states therefore point at the same Canvas object.
            CType(stateObj, TextState).CanvasField = Me.f_Canvas

            Return CType(stateObj, TextState)
        End Function

    End Class

End Namespace
