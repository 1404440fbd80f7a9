Imports System.Windows.Input

Namespace CommandForBinding

    ''' <summary>
    ''' A command that runs the given action with the command parameter; it can always execute.
    ''' </summary>
    Public Class DelegateCommand(Of T)
        Inherits CommandBase
        Implements ICommand

        Private ReadOnly f_execute As Action(Of T)

        Public Sub New(ByVal execute As Action(Of T))
            f_execute = execute
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
            Return True
        End Function

        Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute
            f_execute(CType(parameter, T))
        End Sub

    End Class

End Namespace
