' Holds a Grid container and a UserControl panel as an action state, and copies both by passing
' each one through CloneElement.
Namespace Actions.ActionStates
Public Class AdditionalPanelState

    Implements IActionState

#Region " Fields "

    Private f_PanelContainer As System.Windows.Controls.Grid
    Private f_UserPanel As System.Windows.Controls.UserControl

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    Public Property PanelContainer As System.Windows.Controls.Grid
        Get
            Return f_PanelContainer
        End Get
        Set(value As System.Windows.Controls.Grid)
            f_PanelContainer = value
        End Set
    End Property

    Public Property UserPanel As System.Windows.Controls.UserControl
        Get
            Return f_UserPanel
        End Get
        Set(value As System.Windows.Controls.UserControl)
            f_UserPanel = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Overridable Function Copy() As IActionState Implements IActionState.Copy
        Return Copy(Nothing)
    End Function

    ''' <summary>
    ''' Fills the given target, or a new AdditionalPanelState when Nothing is passed, so a subclass
    ''' can hand in its own instance; a target of an unrelated type makes the DirectCast throw
    ''' InvalidCastException.
    ''' </summary>
    Public Overridable Function Copy(stateObj As IActionState) As IActionState

        If stateObj Is Nothing Then
            stateObj = New AdditionalPanelState()
        End If

        ' The copy receives what CloneElement returns, not the source's own Grid and UserControl
        ' objects.
        DirectCast(stateObj, AdditionalPanelState).PanelContainer = f_PanelContainer.CloneElement()
        DirectCast(stateObj, AdditionalPanelState).UserPanel = f_UserPanel.CloneElement()

        Return DirectCast(stateObj, AdditionalPanelState)


    End Function

#End Region

End Class
End Namespace
