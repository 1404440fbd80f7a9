' Holds one model made of several sides, together with its name, title, type and settings such as
' HardCover, BookCount and TorusColor. Most behaviour runs through the side list. IsChanged asks
' each side's editor whether it has changes. The watermark methods first change every linked
' editor and then re-render each side's preview, so the new image shows. The constructors chain
' down to the four-argument one, which fills name, title, type and sides.
Imports System.Windows.Media

''' <summary>
''' Данный класс отображает свойства 
''' и собирает объекты ModelSide в контейнер
''' </summary>
''' <remarks></remarks>
Public Class Model
#Region "Fields"
    Private f_ModelTitle As String
    Private f_previewImage As String
    Private f_ModelName As String
    Private f_ModelType As ModelTypes
    Private f_ModelSides As List(Of SELBETIX.Core.ModelSide)
    Private f_ModelPath As String
    Private f_HardCover As Boolean
    Private f_BookCount As Integer
    ''' <summary>
    ''' Starts as white, the same default that ModelSide uses for its own TorusColor.
    ''' </summary>
    Private f_TorusColor As System.Windows.Media.Color = Colors.White
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Конструктор по умолчанию для создания пустой модели
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Chains with no side list, so ModelSides stays Nothing until it is set; IsChanged and the
        ' side loops need a list assigned first.
        Me.New(String.Empty, Nothing)
    End Sub

    ''' <summary>
    ''' Создает модель только с именем
    ''' </summary>
    ''' <param name="modelName">имя модели</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal modelName As String)
        Me.New(modelName, Nothing)
    End Sub

    ''' <summary>
    ''' Создает модель только с именем и списком граней
    ''' </summary>
    ''' <param name="modelName">Имя модели</param>
    ''' <param name="modelSides">Список граней</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal modelName As String, ByVal modelSides As List(Of ModelSide))
        ' The title defaults to an empty string and the type to ModelTypes.No.
        Me.New(modelName, String.Empty, ModelTypes.No, modelSides)
    End Sub

    ''' <summary>
    ''' Создает модель с именем и списком граней
    ''' </summary>
    ''' <param name="modelName">Имя модели</param>
    ''' <param name="modelTitle">Заголовок</param>
    ''' <param name="modelSides">Список отдельных сторон модели</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal modelName As String, ByVal modelTitle As String, ByVal modelType As ModelTypes, ByVal modelSides As List(Of ModelSide))
        ' Keeps a reference to the caller's list rather than building a new one, so later edits to
        ' that list show in the model.
        f_ModelName = modelName
        f_ModelSides = modelSides
        f_ModelTitle = modelTitle
        f_ModelType = modelType
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' True as soon as one side has an editor that reports changes; sides with no editor attached
    ''' are skipped, and an empty list gives False.
    ''' </summary>
    Public ReadOnly Property IsChanged() As Boolean
        Get
            For Each item As ModelSide In ModelSides
                If item.WindowLink IsNot Nothing _
                AndAlso item.WindowLink.IsChanged Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public Property ModelTitle As String
        Get
            Return f_ModelTitle
        End Get
        Set(ByVal value As String)
            f_ModelTitle = value
        End Set
    End Property

    Public Property PreviewImage As String
        Get
            Return f_previewImage
        End Get
        Set(ByVal value As String)
            f_previewImage = value
        End Set
    End Property

    Public Property ModelName As String
        Get
            Return f_ModelName
        End Get
        Set(ByVal value As String)
            f_ModelName = value
        End Set
    End Property

    Public Property ModelType As ModelTypes
        Get
            Return f_ModelType
        End Get
        Set(ByVal value As ModelTypes)
            f_ModelType = value
        End Set
    End Property

    Public Property ModelSides As List(Of ModelSide)
        Get
            Return f_ModelSides
        End Get
        Set(ByVal value As List(Of ModelSide))
            f_ModelSides = value
        End Set
    End Property

    Public Property ModelPath As String
        Get
            Return f_ModelPath
        End Get
        Set(ByVal value As String)
            f_ModelPath = value
        End Set
    End Property

    Public Property HardCover As Boolean
        Get
            Return f_HardCover
        End Get
        Set(ByVal value As Boolean)
            f_HardCover = value
        End Set
    End Property

    Public Property BookCount As Integer
        Get
            Return f_BookCount
        End Get
        Set(ByVal value As Integer)
            f_BookCount = value
        End Set
    End Property

    Public Property TorusColor As System.Windows.Media.Color
        Get
            Return f_TorusColor
        End Get
        Set(ByVal value As System.Windows.Media.Color)
            f_TorusColor = value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Меняет preview у всех элементов ModelSides
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpDateModelSides()
        ' Re-renders each side's preview from its editor; a side without an editor keeps its
        ' current preview, since ImageSourseUpdate does nothing then.
        For Each side As SELBETIX.Core.ModelSide In ModelSides
            side.ImageSourseUpdate()
        Next
    End Sub

    ''' <summary>
    ''' Adds a watermark in each linked editor, then refreshes all previews so the watermark appears
    ''' in them; the refresh must come after the editor changes, or the previews keep the old image.
    ''' </summary>
    Public Sub AddWatermarker()
        For Each model As ModelSide In ModelSides
            If Not model.WindowLink Is Nothing Then
                model.WindowLink.AddWaterMark()
            End If
        Next
        UpDateModelSides()
    End Sub

    ''' <summary>
    ''' Reverses AddWatermarker in the same two steps: every linked editor drops its watermark, then
    ''' all previews are re-rendered.
    ''' </summary>
    Public Sub DeleteWatermarker()
        For Each model As ModelSide In ModelSides
            If Not model.WindowLink Is Nothing Then
                model.WindowLink.DeleteWaterMark()
            End If
        Next
        UpDateModelSides()
    End Sub
#End Region

End Class
