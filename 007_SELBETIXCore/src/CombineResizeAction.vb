' Records a resize applied to a group of models: the model list, a delta, a target point and a
' handle number. The class overrides only Name, so Undo and Redo behave as BaseCombineAction
' defines them.
Imports System.Windows
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports Odyssey.ApplicationExceptions

Public Class CombineResizeAction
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

    Private f_Delta As Point
    Public Property Delta() As Point
        Get
            Return f_Delta
        End Get
        Set(ByVal value As Point)
            f_Delta = value
        End Set
    End Property

    Private f_MoveTo As Point
    Public Property MoveTo() As Point
        Get
            Return f_MoveTo
        End Get
        Set(ByVal value As Point)
            f_MoveTo = value
        End Set
    End Property

    Private f_HandleNumber As Int32
    Public Property HandleNumber() As Int32
        Get
            Return f_HandleNumber
        End Get
        Set(ByVal value As Int32)
            f_HandleNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The parameterless constructor leaves an empty model list, zero points and handle number 0.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The arguments map out of order: move goes to MoveTo, d to Delta and i to HandleNumber. The
    ''' list is stored by reference as given.
    ''' </summary>
    Public Sub New(ByVal newModel As List(Of CombineModelInstance), ByVal move As Point, ByVal d As Point, ByVal i As Int32)
        
        Delta = d
        MoveTo = move
        ModelList = newModel
        HandleNumber = i
    End Sub

   
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "ResizeComand"
        End Get
    End Property

End Class
