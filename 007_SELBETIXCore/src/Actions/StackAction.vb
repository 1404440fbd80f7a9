' The base for undoable editor window actions. After every execution, once the base handler has
' run, it pushes itself onto the window's action stack through AddTopAction, and IsStackAction
' reports True.
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates

Namespace Actions
Public MustInherit Class StackAction(Of T As {EditorWindowState, New})

    Inherits BaseAction(Of T)

#Region "LifeCycle"

    Protected Overrides Sub OnAfterExecute(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnAfterExecute(sender, e)
        With Me.ActionState.State
            .EditorWindowControl.AddTopAction(Me)

        End With
    End Sub

#End Region

#Region "Properties"

#Region "BaseAction"

    Public Overrides ReadOnly Property IsStackAction() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region
#End Region
End Class
End Namespace
