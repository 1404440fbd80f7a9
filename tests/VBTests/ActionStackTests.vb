Imports SELBETIX.Core
Imports SELBETIX.Core.Actions
Imports Xunit

Public Class ActionStackTests

    ''' <summary>
    ''' A stub action: every step returns DoneSuccess, and Id, IsStackAction and IsCanExecuteAction
    ''' are never set, so two instances differ only in Name and reference.
    ''' </summary>
    Private Class NamedAction
        Implements IAction

        Private ReadOnly f_name As String

        Public Sub New(ByVal name As String)
            f_name = name
        End Sub

        Public ReadOnly Property Id As Guid Implements IAction.Id
        Public ReadOnly Property Name As String Implements IAction.Name
            Get
                Return f_name
            End Get
        End Property
        Public ReadOnly Property IsStackAction As Boolean Implements IAction.IsStackAction
        Public ReadOnly Property IsCanExecuteAction As Boolean Implements IAction.IsCanExecuteAction
        Public Event BeforeExecute As EventHandler Implements IAction.BeforeExecute
        Public Event AfterExecute As EventHandler Implements IAction.AfterExecute

        Public Function Redo() As ActionGenerals.ExecuteStatus Implements IAction.Redo
            Return ActionGenerals.ExecuteStatus.DoneSuccess
        End Function
        Public Function Undo() As ActionGenerals.ExecuteStatus Implements IAction.Undo
            Return ActionGenerals.ExecuteStatus.DoneSuccess
        End Function
        Public Function ExecuteAction() As ActionGenerals.ExecuteStatus Implements IAction.ExecuteAction
            Return ActionGenerals.ExecuteStatus.DoneSuccess
        End Function
    End Class

    <Fact>
    Public Sub OnlyAChangeBackgroundActionAlreadyInTheStackIsRefused()
        Dim stack As New ActionStack()
        Dim background As New NamedAction("ChangeBackgroundAction")
        Dim line As New NamedAction("LineAction")

        Assert.Equal(ActionGenerals.ActionStackStatus.ActionAdded, stack.AddAction(background))
        ' The same ChangeBackgroundAction added again is expected to come back as ActionDuplicate
        ' and not be stored a second time.
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionDuplicate, stack.AddAction(background))
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionAdded, stack.AddAction(line))
        ' The same LineAction instance added twice is accepted both times, so the length is 3: one
        ' background entry and two line entries.
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionAdded, stack.AddAction(line))
        Assert.Equal(3, stack.StackLength)
    End Sub

    <Fact>
    Public Sub AddingAndRemovingReportCapacityChangesAndAnEmptyStackHasNoTopAction()
        Dim stack As New ActionStack()
        Dim capacity As Integer = 0
        ' Sums every reported ChangeCount; two adds and two removes must cancel out, for example
        ' +1, +1, -1, -1, and the refused removes must leave the total at zero.
        AddHandler stack.ChangeStackCapacity, Sub(sender, e) capacity += e.ChangeCount
        Dim action As New NamedAction("LineAction")

        stack.AddAction(action)
        stack.AddAction(New NamedAction("TextAction"))
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionRemoved, stack.RemoveAction(action))
        ' Removing an action that is no longer in the stack is expected to report
        ' ActionNotPresent, not to throw.
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionNotPresent, stack.RemoveAction(action))
        ' Only TextAction is left, so it is the top action removed; a second call finds the stack
        ' empty and gets ActionNotPresent.
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionRemoved, stack.RemoveTopAction())
        Assert.Equal(ActionGenerals.ActionStackStatus.ActionNotPresent, stack.RemoveTopAction())
        Assert.Equal(0, capacity)
        Assert.Equal(0, stack.StackLength)
    End Sub

End Class
