Imports System.Windows.Input
Imports SELBETIX.Core.ActionGenerals


Namespace Actions
''' <summary>
''' Exposes a non-stack action as a WPF ICommand, so it can be bound to menu items and buttons.
''' </summary>
Public MustInherit Class NonStackCommandAction(Of T As {New, IActionState})
    Inherits NonStackAction(Of T)
    Implements ICommand

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of T))
        MyBase.New()
        'the sate is a base type command to keep track of the calling parameter values and the save point values for this action
        ActionState = actionStateValue
    End Sub

#End Region

#Region "ICOmmand Interface"
    ''' <summary>
    ''' This method should only be overridden in the rare case where all instances of an action type should 
    ''' share the same canExecute logic
    ''' </summary>
    ''' <param name="parameter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        ' The parameter is ignored; the answer comes only from the action's own flag.
        Return IsCanExecuteAction
    End Function


    ''' <summary>
    ''' This event is not raised anywhere in this class, so a bound control is not told when
    ''' IsCanExecuteAction changes.
    ''' </summary>
    Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

    ''' <summary>
    ''' Executes as an action command 
    ''' </summary>
    ''' <param name="parameter">If a parameter is passed, the command processing will use the parameter as the
    ''' parameters containing the states needed to perform the action</param>
    ''' <remarks></remarks>
    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
        'test the state parameter type, if calling Execute with a parameter with a matching action state expected...

        If parameter IsNot Nothing Then

            ' A parameter of any other type is ignored and nothing executes. A matching one also
            ' replaces the stored ActionState for later calls.
            If TypeOf parameter Is ActionState(Of T) Then

                ActionState = CType(parameter, ActionState(Of T))
                ExecuteAction()
            End If
        Else

            'use the optionally provided static action state data stored when command was installed
            'this is used for generic commmands with the same action but different settings for each usage
            If ActionStateLoad IsNot Nothing Then
                ' With no parameter, the state loaded when the command was installed is used. If
                ' none was loaded, nothing executes.
                ActionState = ActionStateLoad
                ExecuteAction()
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
