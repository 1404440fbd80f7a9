' Extends the panel state with an Expander control and its expanded flag, and copies both into a
' new or a given target.
Namespace Actions.ActionStates
Public Class AdditionalPanelWithExpanderState
    Inherits AdditionalPanelState

#Region " Fields "

    Private f_Expander As System.Windows.Controls.Expander

    Private f_IsExpanded As Boolean
#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    Public Property Expander As System.Windows.Controls.Expander
        Get
            Return f_Expander
        End Get
        Set(value As System.Windows.Controls.Expander)
            f_Expander = value
        End Set
    End Property

    Public Property IsExpanded As Boolean
        Get
            Return f_IsExpanded
        End Get
        Set(value As Boolean)
            f_IsExpanded = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overrides Function Copy() As IActionState
        Return Copy(Nothing)
    End Function

    ''' <summary>
    ''' Does not call MyBase.Copy, so only Expander and IsExpanded are written; on a fresh target
    ''' PanelContainer and UserPanel stay Nothing, and on a given target they keep what they already
    ''' held.
    ''' </summary>
    Public Overrides Function Copy(stateObj As IActionState) As IActionState
        If stateObj Is Nothing Then
            stateObj = New AdditionalPanelWithExpanderState()

        End If
        ' Expander goes through CloneElement, while IsExpanded, a Boolean, is copied by value.
        DirectCast(stateObj, AdditionalPanelWithExpanderState).Expander = f_Expander.CloneElement()
        DirectCast(stateObj, AdditionalPanelWithExpanderState).IsExpanded = f_IsExpanded

        Return DirectCast(stateObj, AdditionalPanelWithExpanderState)
    End Function

#End Region

End Class
End Namespace
