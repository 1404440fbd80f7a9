' Keeps an ordered list of IAction objects and reports changes through events: an add raises
' ChangeStackCapacity with a count of 1 and then AddActionEvent, and each successful removal
' raises ChangeStackCapacity with -1. Code can build its own ActionStack or use the shared one
' from CurrentActionStack, which is created on first access. RemoveActionAt and RemoveTopAction
' take their bounds from StackLength.
Namespace Actions
Public Class ActionStack

#Region " Fields "

    Private f_Stack As New List(Of IAction)

    Private Shared f_CurrentActionStack As ActionStack

    Private Shared f_StackPointer As Integer ' Position in the stack. Index of the last executed action

#End Region

#Region " Events "

    ''' <summary>
    ''' ChangeCount carries the signed change in item count: +1 from AddAction and -1 from either
    ''' removal method.
    ''' </summary>
    Public Event ChangeStackCapacity As EventHandler(Of ActionStack.ChangeStackCapacityEventArgs)

    Public Class ChangeStackCapacityEventArgs
        Inherits EventArgs

        Private f_changeCount As Integer = 0

        Public Sub New()

        End Sub

        Public Sub New(p_changeCount As Integer)
            f_changeCount = p_changeCount
        End Sub
        Public Property ChangeCount As Integer
            Get
                Return f_changeCount
            End Get
            Set(value As Integer)
                f_changeCount = value
            End Set
        End Property

    End Class

    Protected Sub OnChangeStackCapacity(ByVal sender As Object, ByVal e As ChangeStackCapacityEventArgs)
        RaiseEvent ChangeStackCapacity(sender, e)
    End Sub


    ''' <summary>
    ''' Raised only by AddAction, after ChangeStackCapacity, so handlers of both events see the
    ''' action already in the list.
    ''' </summary>
    Public Event AddActionEvent As EventHandler(Of EventArgs)

    Protected Sub OnAddActionStackEvent(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent AddActionEvent(sender, e)
    End Sub

#End Region

#Region " Constructors "

    Public Sub New()

    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Stack As List(Of IAction)
        Get
            Return f_Stack
        End Get

    End Property

    Public Function AddAction(action As IAction) As ActionGenerals.ActionStackStatus
        ' With Or, an instance already in the list is refused only when its Name is
        ' "ChangeBackgroundAction"; any other action is appended again even if it is already
        ' present.
        If Not f_Stack.Contains(action) Or Not action.Name = "ChangeBackgroundAction" Then

            f_Stack.Add(action)
            OnChangeStackCapacity(Me, New ActionStack.ChangeStackCapacityEventArgs(1))

            OnAddActionStackEvent(Me, New EventArgs())
            Return ActionGenerals.ActionStackStatus.ActionAdded

        Else : Return ActionGenerals.ActionStackStatus.ActionDuplicate
        End If

    End Function

    Public Function RemoveAction(action As IAction) As ActionGenerals.ActionStackStatus
        If f_Stack.Contains(action) Then

            ' List.Remove takes out only the first occurrence, so an action added twice is still
            ' present after one call.
            f_Stack.Remove(action)
            OnChangeStackCapacity(Me, New ActionStack.ChangeStackCapacityEventArgs(-1))

            Return ActionGenerals.ActionStackStatus.ActionRemoved

        Else : Return ActionGenerals.ActionStackStatus.ActionNotPresent
        End If
    End Function
    Public Function RemoveActionAt(index As Integer) As ActionGenerals.ActionStackStatus

        ' The second test handles the empty stack: RemoveTopAction on zero items passes index -1,
        ' which passes 0 > -1 but fails 0 > 0, so the result is ActionNotPresent.
        If StackLength > index And StackLength > 0 Then

            f_Stack.RemoveAt(index)
            OnChangeStackCapacity(Me, New ActionStack.ChangeStackCapacityEventArgs(-1))

            Return ActionGenerals.ActionStackStatus.ActionRemoved

        Else : Return ActionGenerals.ActionStackStatus.ActionNotPresent
        End If

    End Function
    Public Function RemoveTopAction() As ActionGenerals.ActionStackStatus

        Return RemoveActionAt(StackLength - 1)
    End Function

    Public ReadOnly Property StackLength As Integer
        Get
            Return CInt(IIf(f_Stack IsNot Nothing, f_Stack.Count, -1))
        End Get
    End Property

    ''' <summary>
    ''' Every caller of this property gets the same instance, and through it the same list.
    ''' </summary>
    Public Shared ReadOnly Property CurrentActionStack As ActionStack
        Get
            If f_CurrentActionStack Is Nothing Then
                f_CurrentActionStack = New ActionStack()

            End If
            Return f_CurrentActionStack
        End Get
    End Property

    Public Shared ReadOnly Property StackPointer As Integer
        Get

            Return f_StackPointer
        End Get


    End Property

#End Region

#Region " Methods "

#End Region
End Class

End Namespace
