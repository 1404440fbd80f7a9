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

        Private ReadOnly f_id As System.Guid = System.Guid.NewGuid()

        ''' <summary>
        ''' The layer is added by LayersViewModel before this step is pushed; the step itself only
        ''' marks that add in the window's undo stack.
        ''' </summary>
        Public Function ExecuteAction() As ExecuteStatus Implements IAction.ExecuteAction
            Return ExecuteStatus.DoneSuccess
        End Function

        Public ReadOnly Property Id() As System.Guid Implements IAction.Id
            Get
                Return f_id
            End Get
        End Property

        Public ReadOnly Property IsCanExecuteAction As Boolean Implements IAction.IsCanExecuteAction
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property IsStackAction As Boolean Implements IAction.IsStackAction
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IAction.Name
            Get
                Return "AddLayerAction"
            End Get
        End Property

        ' EditorWindowBase.Undo/Redo find this step by its name and take the layer out or put it
        ' back themselves, so neither of these is called by them.
        Public Function [Redo]() As ExecuteStatus Implements IAction.Redo
            Return ExecuteStatus.DoneSuccess
        End Function

        Public Function Undo() As ExecuteStatus Implements IAction.Undo
            Return ExecuteStatus.DoneSuccess
        End Function
    End Class
End Namespace
