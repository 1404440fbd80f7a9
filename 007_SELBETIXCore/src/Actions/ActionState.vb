' Pairs a state object of type T with the ExecuteStatus of its action, creates the state on demand
' and can duplicate both.
Imports SELBETIX.Core.ActionGenerals
Namespace Actions
Public Class ActionState(Of T As {New, IActionState})

#Region " Fields "

    Private f_State As T

    Private f_ExecuteStatus As ActionGenerals.ExecuteStatus = ActionGenerals.ExecuteStatus.NotStarted


#End Region

#Region " Constructors "

    Public Sub New()

    End Sub
#End Region

#Region " Properties "

    ''' <summary>
    ''' A missing state is created with New T() on read, so code that reads State does not receive
    ''' Nothing.
    ''' </summary>
    Public Property State As T
        Get
            If f_State Is Nothing Then
                f_State = New T()
            End If

            Return f_State
        End Get
        Set(value As T)
            f_State = value
        End Set
    End Property

    Public Property ExecuteStatus As ExecuteStatus
        Get
            Return f_ExecuteStatus
        End Get
        Set(value As ExecuteStatus)
            f_ExecuteStatus = value
        End Set
    End Property

#End Region

#Region " Methods "

    Public Function Copy() As ActionState(Of T)
        Dim actionState As New ActionState(Of T)
        actionState.ExecuteStatus = Me.f_ExecuteStatus
        ' Reads State through the property, so a source without a state gets a fresh T first; the
        ' DirectCast requires the state's Copy to return a T.
        actionState.State = DirectCast(Me.State.Copy(), T)
        Return actionState

    End Function

#End Region

End Class
End Namespace
