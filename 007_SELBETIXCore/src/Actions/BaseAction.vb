Imports System.Windows.Markup
Imports SELBETIX.Core.Interfaces
Imports SELBETIX.Core.Actions.Interfaces

Namespace Actions
    Public MustInherit Class BaseAction(Of T As {IActionState, New})
        Inherits MarkupExtension
        Implements IAction

        Public MustOverride ReadOnly Property Name As String Implements IAction.Name

        ''' <summary>
        ''' Gets or sets the action state loaded.
        ''' It could be used in Pipe for initialization
        ''' </summary>
        ''' <remarks></remarks>
        Public Overridable Property ActionStateLoad As ActionState(Of T)

        ''' <summary>
        ''' f_id already starts with a new Guid, so the Empty check only regenerates it if the field
        ''' has been left empty.
        ''' </summary>
        Public Overridable ReadOnly Property Id As Guid Implements IAction.Id
            Get
                If f_id = Guid.Empty Then
                    f_id = Guid.NewGuid
                End If
                Return f_id
            End Get
        End Property
        Private f_id As Guid = Guid.NewGuid
        Private f_windowId As Guid

        ''' <summary>
        ''' Instance of state which was before executing current action
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Property ActionStateBegin() As ActionState(Of T)
            Get
                Return f_ActionStateBegin
            End Get
            Set(ByVal value As ActionState(Of T))
                f_ActionStateBegin = value
            End Set
        End Property
        Private f_ActionStateBegin As ActionState(Of T)

        ''' <summary>
        ''' Current state of action
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Property ActionState() As ActionState(Of T)
            Get
                Return f_ActionState
            End Get
            Set(ByVal value As ActionState(Of T))
                f_ActionState = value
            End Set
        End Property
        Private f_ActionState As ActionState(Of T)

        ''' <summary>
        ''' Instance of state which was after executing current action
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Property ActionStateEnd() As ActionState(Of T)
            Get
                Return f_ActionStateEnd
            End Get
            Set(ByVal value As ActionState(Of T))
                f_ActionStateEnd = value
            End Set
        End Property
        Private f_ActionStateEnd As ActionState(Of T)

        ''' <summary>
        ''' Gets state of action after current execute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overridable Function Undo() As ActionGenerals.ExecuteStatus Implements IAction.Undo

        End Function

        ''' <summary>
        ''' Gets state of action after current execute
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' MustOverride
        Public MustOverride Function Redo() As ActionGenerals.ExecuteStatus Implements IAction.Redo

        'abstract method for raising the event
        Public MustOverride Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of T)) As ActionGenerals.ExecuteStatus

        ''' <summary>
        ''' AfterExecute runs only after a DoneSuccess result, while BeforeExecute runs on every
        ''' execution that passes IsCanExecuteAction.
        ''' </summary>
        Protected Overridable Sub OnAfterExecute(ByVal sender As Object, ByVal e As EventArgs)
            'Execute all attached methods
            RaiseEvent AfterExecute(sender, e)
        End Sub

        Protected Overridable Sub OnBeforeExecute(ByVal sender As Object, ByVal e As EventArgs)
            'Execute all attached methods
            RaiseEvent BeforeExecute(sender, e)
        End Sub

        ''' <summary>
        ''' Untyped field, so it is Object. Both events receive this instance as sender and Nothing
        ''' as EventArgs, not EventArgs.Empty.
        ''' </summary>
        Protected sender = Me
        Protected e As EventArgs = Nothing

        ''' <summary>
        ''' ActionState is passed ByRef, so whatever p_actionState holds after the call is written
        ''' back through the ActionState setter.
        ''' </summary>
        Public Function ExecuteAction() As ActionGenerals.ExecuteStatus Implements IAction.ExecuteAction
            'Check if call of method "Execute" of current object is regular, just current action state is used
            Return ExecuteAction(ActionState)
        End Function


        ''' <summary>
        ''' Executes an action for different states of action
        ''' </summary>
        ''' <param name="p_actionState">State for executing current action</param>
        ''' <returns>ExecuteStatus.DoneSuccess or ExecuteStatus.DoneError if first execution, 
        ''' ExecuteStatus.BlockedExecution if execution is not needed yet</returns>
        ''' <remarks></remarks>
        Private Function ExecuteAction(ByRef p_actionState As ActionState(Of T)) As ActionGenerals.ExecuteStatus

            'checks if the action is possible to execute
            'there are cases when the action can not be executed just because of the smaller changes on image 
            If IsCanExecuteAction Then

                ' Backing fields are set directly, so overrides of the ActionState,
                ' ActionStateBegin and ActionStateEnd setters are not called here.
                f_ActionState = p_actionState
                If IsStackAction Then
                    'Save state before execution
                    f_ActionStateBegin = p_actionState.Copy
                    ' The before-snapshot is taken and marked NotStarted even if execution later
                    ' fails.
                    f_ActionStateBegin.ExecuteStatus = ActionGenerals.ExecuteStatus.NotStarted
                End If

                OnBeforeExecute(sender, e)

                'Executes the main method for doing the changes
                Dim result = ExecuteActionEvent(p_actionState)

                'Adds action if only the result was done successfully
                If result = ActionGenerals.ExecuteStatus.DoneSuccess Then

                    ' On any result other than DoneSuccess, ActionStateEnd keeps its previous
                    ' value while ActionStateBegin has already been replaced.
                    If IsStackAction Then
                        'Save state after execution
                        f_ActionStateEnd = p_actionState.Copy
                        f_ActionStateEnd.ExecuteStatus = result
                    End If

                    OnAfterExecute(sender, e)
                End If

                Return result

            Else
                ' Nothing is stored and neither event is raised when the action cannot run.
                Return ActionGenerals.ExecuteStatus.BlockedExecution
            End If

        End Function

        ''' <summary>
        ''' Gets if this action is used in "Action Stack"
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' MustOverride
        Public MustOverride ReadOnly Property IsStackAction As Boolean Implements IAction.IsStackAction

        ''' <summary>
        ''' Indicates if action could be executed in current application status
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' MustOverride
        Public MustOverride ReadOnly Property IsCanExecuteAction As Boolean Implements IAction.IsCanExecuteAction

        ''' <summary>
        ''' Returns the action itself, so declaring it as a XAML markup extension yields this
        ''' instance.
        ''' </summary>
        Public Overrides Function ProvideValue(serviceProvider As System.IServiceProvider) As Object
            Return Me
        End Function

        Public Event AfterExecute As EventHandler Implements IAction.AfterExecute
        Public Event BeforeExecute As EventHandler Implements IAction.BeforeExecute
    End Class
End Namespace
