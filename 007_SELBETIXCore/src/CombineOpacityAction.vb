Imports SELBETIX.Core.ViewModels.ToolsModels
Imports Odyssey.ApplicationExceptions

''' <summary>
''' Applies one opacity change to every model in the list as a relative offset, so Undo subtracts
''' exactly what Redo added and the pair returns each model to its prior value.
''' </summary>
Public Class CombineOpacityAction
    Inherits BaseCombineAction

    Private f_model As List(Of CombineModelInstance) = New List(Of CombineModelInstance)
    Property ModelList() As List(Of CombineModelInstance)
        Get
            Return f_model
        End Get
        Set(ByVal value As List(Of CombineModelInstance))
            f_model = value
        End Set
    End Property

    Private f_NewOpacity As Double
    Public Property NewOpacity() As Double
        Get
            Return f_NewOpacity
        End Get
        Set(ByVal value As Double)
            f_NewOpacity = value
        End Set
    End Property


    Public Sub New()

    End Sub
    Public Sub New(ByVal newModel As List(Of CombineModelInstance), ByVal opacity As Double)
        NewOpacity = opacity
        ModelList = newModel
    End Sub

    Public Overrides Sub Redo()
        For Each item In ModelList
            ' NewOpacity is added, not assigned: an offset of 0.2 on models at 0.5 and 0.7 gives
            ' 0.7 and 0.9, and a second Redo adds it again.
            item.OpacityModel += NewOpacity
        Next
    End Sub

    Public Overrides Sub Undo()
        For Each item In ModelList
            item.OpacityModel -= NewOpacity
        Next
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "OpacityComand"
        End Get
    End Property

End Class
