Imports SELBETIX.Core.ViewModels.ToolsModels
Imports Odyssey.ApplicationExceptions

''' <summary>
''' Applies one opacity to every model in the list. The models' prior opacities are kept when the
''' action is made, so Undo returns each model to its own prior value.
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


    ''' <summary>
    ''' Each model's opacity before the change, in ModelList order.
    ''' </summary>
    Private f_oldOpacity As List(Of Double) = New List(Of Double)
    Public ReadOnly Property OldOpacity() As List(Of Double)
        Get
            Return f_oldOpacity
        End Get
    End Property

    Public Sub New()

    End Sub
    Public Sub New(ByVal newModel As List(Of CombineModelInstance), ByVal opacity As Double)
        NewOpacity = opacity
        ModelList = newModel
        f_oldOpacity = newModel.Select(Function(m) m.OpacityModel).ToList()
    End Sub

    Public Overrides Sub Redo()
        For Each item In ModelList
            item.OpacityModel = NewOpacity
        Next
    End Sub

    Public Overrides Sub Undo()
        For i = 0 To ModelList.Count - 1
            ModelList(i).OpacityModel = OldOpacity(i)
        Next
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "OpacityComand"
        End Get
    End Property

End Class
