Imports DrawToolsLib
Imports System.Windows
Imports System.Windows.Controls
Imports SELBETIX.Core.Windows

Namespace Actions.MenuActions
    Public Class AddLayerAction
        Implements IAction

        ' Event occures after action executed.
        Public Event AfterExecute(ByVal sender As Object, ByVal e As EventArgs) Implements IAction.AfterExecute
        Public Event BeforeExecute(ByVal sender As Object, ByVal e As EventArgs) Implements IAction.BeforeExecute

        ''' <summary>
        ''' ExecuteAction changes nothing and returns the default ExecuteStatus value.
        ''' </summary>
        Public Function ExecuteAction() As ExecuteStatus Implements IAction.ExecuteAction
        End Function

        Public ReadOnly Property Id() As System.Guid Implements IAction.Id
            Get

            End Get
        End Property

        ''' <summary>
        ''' Both flag getters set no value, so IsCanExecuteAction and IsStackAction return False.
        ''' </summary>
        Public ReadOnly Property IsCanExecuteAction As Boolean Implements IAction.IsCanExecuteAction
            Get

            End Get
        End Property

        Public ReadOnly Property IsStackAction As Boolean Implements IAction.IsStackAction
            Get

            End Get
        End Property

        ''' <summary>
        ''' Name is the only member here that returns a set value.
        ''' </summary>
        Public ReadOnly Property Name As String Implements IAction.Name
            Get
                Return "AddLayerAction"
            End Get
        End Property

        ' Perform redo command operation.
        Public Function [Redo]() As ExecuteStatus Implements IAction.Redo

        End Function

        ' Perform undo command operation.
        Public Function Undo() As ExecuteStatus Implements IAction.Undo

        End Function
    End Class
End Namespace
