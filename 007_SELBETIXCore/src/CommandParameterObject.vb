' Pairs a command name with a payload object of any type; the parameterless constructor leaves the
' name empty and the payload Nothing.
Imports System.Windows

Public Class CommandParameterObject
    Private f_CommandName As String = String.Empty
    Private f_ParametersBaseObject As Object = Nothing

    Public Sub New()

    End Sub

    Public Sub New(p_CommandName As String, p_ParametersBaseObject As Object)

        f_CommandName = p_CommandName
        f_ParametersBaseObject = p_ParametersBaseObject

    End Sub

    Public Property CommandName As String
        Get
            Return Me.f_CommandName
        End Get
        Set(value As String)
            Me.f_CommandName = value
        End Set
    End Property

    Public ReadOnly Property ParametersBaseObject As Object
        Get
            Return Me.f_ParametersBaseObject
        End Get
    End Property

    ''' <summary>
    ''' This is the only way to replace the payload after construction; although value is passed
    ''' ByRef, it is only read, so the caller's variable is left unchanged.
    ''' </summary>
    Public Sub SetParametersBaseObjectValue(ByRef value As Object)
        Me.f_ParametersBaseObject = value
    End Sub
End Class
