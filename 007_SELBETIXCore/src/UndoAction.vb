' Steps an editor window back through its action stack by MoveStepsCount, read from an
' ExecuteActionState, mirroring RedoAction. As a non-stack action, it does not push itself onto
' the stack it walks. StackLayers is a lazily created list of layer view models that this Undo
' does not read.
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.ViewModels

Public Class UndoAction
    Inherits Actions.NonStackCommandAction(Of ActionStates.ExecuteActionState)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of ActionStates.ExecuteActionState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of ActionStates.ExecuteActionState)) As ExecuteStatus
        With p_actionState.State

            .EditorWindowControl.Undo(.MoveStepsCount)

        End With
        Return ExecuteStatus.DoneSuccess
    End Function
#End Region

#Region "Properties"

#Region "Stack Access"
    ''' <summary>
    ''' Backing field for StackLayers. Subclasses that read it directly may find Nothing, which the
    ''' getter never returns.
    ''' </summary>
    Protected _stackLayers As List(Of LayerViewModel)
#End Region
#Region "BaseAction"

    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property
    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "UndoAction"
        End Get
    End Property

    ''' <summary>
    ''' The getter replaces a missing list with a new empty one, so it never returns Nothing, even
    ''' after Nothing is assigned. The setter stores the caller's list reference itself, not a copy.
    ''' </summary>
    Public Property StackLayers() As List(Of LayerViewModel)
        Get
            If _stackLayers Is Nothing Then
                _stackLayers = New List(Of LayerViewModel)
            End If
            Return _stackLayers
        End Get
        Set(ByVal value As List(Of LayerViewModel))
            _stackLayers = value
        End Set

    End Property
#End Region
#End Region

End Class
