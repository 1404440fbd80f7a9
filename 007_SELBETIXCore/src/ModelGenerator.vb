''' <summary>
''' Абстрактный класс для генерации объекта Model
''' </summary>
''' <remarks></remarks>
Public MustInherit Class ModelGenerator : Implements IModelGenerator

    ''' <summary>
    ''' Абстрактный метод генерации граней
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' В производном классе переопределяется этот метод 
    ''' в котором создаются объекты ModelSide и 
    ''' заносятся в List инициализации граней 
    ''' создаваемого объекта Model
    ''' </remarks>
    Public MustOverride Function GetModelSides() As List(Of ModelSide) Implements IModelGenerator.GetModelSides
    Public MustOverride ReadOnly Property ModelName() As String Implements IModelGenerator.ModelName
    Public MustOverride ReadOnly Property ModelTitle() As String Implements IModelGenerator.ModelTitle
    Public MustOverride ReadOnly Property ModelType() As ModelTypes Implements IModelGenerator.ModelType

    ''' <summary>
    ''' Метод создания объекта Model
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModelState() As Model Implements IModelGenerator.GetModelState
        ' ModelName, ModelTitle, ModelType and ModelSides are copied from the generator.
        ' ModelsFactory instead passes all four values to the constructor.
        Dim tempModel As New Model
        tempModel.ModelName = ModelName
        tempModel.ModelTitle = ModelTitle
        tempModel.ModelType = ModelType
        tempModel.ModelSides = GetModelSides()

        Return tempModel
    End Function


End Class
