' Rotates a group of models by a relative angle. Redo adds NewAngle to each model's ModelAngle and
' Undo subtracts it, so the pair returns every model to its prior angle without storing the old
' values.
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports Odyssey.ApplicationExceptions
Public Class CombineRotateAction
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

    Private f_NewAngle As Double
    Public Property NewAngle() As Double
        Get
            Return f_NewAngle
        End Get
        Set(ByVal value As Double)
            f_NewAngle = value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal newModel As List(Of CombineModelInstance), ByVal newValue As Double)
        NewAngle = newValue
        ModelList = newModel
    End Sub


    Public Overrides Sub Redo()
        For Each item In ModelList
            ' The change is cumulative. A model at 30 with NewAngle 15 goes to 45, and a second
            ' Redo without an Undo takes it to 60; no wrapping at 360 is applied.
            item.ModelAngle += NewAngle
        Next
    End Sub

    Public Overrides Sub Undo()
        For Each item In ModelList
            item.ModelAngle -= NewAngle
        Next
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Return "RotateComand"
        End Get
    End Property
End Class
