Imports SELBETIX.Core.ActionGenerals

Namespace Actions
''' <summary>
''' the base class for actions that cannot be stacked
''' </summary>
''' <remarks></remarks>
Public MustInherit Class NonStackAction(Of T As {New, IActionState})


    Inherits BaseAction(Of T)

#Region "LifeCycle"


#End Region

#Region "Properties"

#Region "BaseAction"

    ''' <summary>
    ''' sets the stackable flag as false
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property IsStackAction() As Boolean
        Get
            Return False
        End Get
    End Property
#End Region

#End Region

#Region "Stack Access"
    ''' <summary>
    ''' Non-stack actions keep no undo history, so Undo and Redo only report NotImplemented.
    ''' </summary>
    Public Overrides Function Redo() As ExecuteStatus
        Return ExecuteStatus.NotImplemented
    End Function

    Public Overrides Function Undo() As ExecuteStatus
        Return ExecuteStatus.NotImplemented
    End Function
#End Region
End Class
End Namespace
