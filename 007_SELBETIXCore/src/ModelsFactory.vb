Imports System.Windows.Markup

''' <summary>
''' Класс фабрика объектов Models 
''' Уже созданные модели.Для получения списка всех filled моделей необходимо 
''' вызывать метод GetBindingSource()
''' </summary>
''' <remarks></remarks>
Public Class ModelsFactory : Inherits MarkupExtension

    ''' <summary>
    ''' Lets XAML use this class as a markup extension that yields the model list directly.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return Me.GetBindingSource
    End Function

    ''' <summary>
    ''' Every call builds a new list of new Model instances, so each XAML use gets its own models
    ''' and sides.
    ''' </summary>
    Public Function GetBindingSource() As List(Of Model)
        'Определение объекта типа
        Dim factoryType As Type = Me.GetType
        'Создание emty списка объектов модели Model
        Dim modelCollection As New List(Of Model)
        'Объявлении различных необходимых fields
        Dim tempGenerator As ModelGenerator
        Dim tempModel As Model
        'Перебор всех вложенных производных типов от класса ModelGenerator
        For Each subType As Type In factoryType.GetNestedTypes(Reflection.BindingFlags.Public)
            ' Only public nested types that derive directly from ModelGenerator match. A class
            ' deriving from another generator is skipped. Each match is created by its full name
            ' with no arguments, so it needs a public parameterless constructor.
            If subType.BaseType Is GetType(ModelGenerator) Then
                'Runtime создание и загрузка assembly объекта generator
                tempGenerator = CType(Reflection.Assembly.GetAssembly(subType).CreateInstance(subType.ToString), ModelGenerator)
                'Создание объекта Model и пополнение его данными из Generatr (имя, список граней)
                tempModel = New Model(tempGenerator.ModelName, _
                                      tempGenerator.ModelTitle, _
                                      tempGenerator.ModelType, _
                                      tempGenerator.GetModelSides)
                'Добавление модели в назначенний семи
                modelCollection.Add(tempModel)
                tempModel = Nothing
                tempGenerator = Nothing
            End If
        Next
        ' Empty when no nested generator matches.
        Return modelCollection

    End Function

    ''' <summary>
    ''' Класс генерации модели Model3D_TwoSidedBox
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_TwoSidedBox : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из двух граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As System.Collections.Generic.List(Of ModelSide)
            ' Sizes are width by height, the pixel size each side's canvas starts at. Both sides
            ' are 400 high; the spine is 100 wide against the front's 350.
            Dim model As New System.Collections.Generic.List(Of ModelSide)()
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(100, 400, "Spine", SideTypes.Spine))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                ' Matches the class name exactly, as does every ModelName in this factory.
                Return "Model3D_TwoSidedBox"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Two Sided Box"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.TwoSidedBox
            End Get
        End Property


    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_ThreeSidedBox
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_ThreeSidedBox : Inherits ModelGenerator
        ''' <summary>
        ''' Создание List из трех граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As System.Collections.Generic.List(Of ModelSide)
            Dim model As New System.Collections.Generic.List(Of ModelSide)()
            ' Top is 350 x 100. Its width equals the front's width and its height equals the
            ' spine's width, so its edges match those two faces.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(100, 400, "Spine", SideTypes.Spine))
            model.Add(New ModelSide(350, 100, "Top", SideTypes.Top))

            Return model
        End Function
        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_ThreeSidedBox"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Three Sided Box"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.ThreeSidedBox
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Класс генерации модели Model3D_BookCover
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_BookCover : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из двух граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' Same sides and sizes as Model3D_TwoSidedBox; only the name, title and type differ.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(100, 400, "Spine", SideTypes.Spine))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_BookCover"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Book Cover"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.BookCover
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_ElectronicMagazine
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_ElectronicMagazine : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из трёх граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' Front and back are both 350 x 400. The spine is only 6 wide.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(350, 400, "Back", SideTypes.Back))
            model.Add(New ModelSide(6, 400, "Spine", SideTypes.Spine))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_ElectronicMagazine"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Electronic Magazine"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.ElectronicMagazine
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Класс генерации модели Model3D_CDCover
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_CDCover : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из двух граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' The front is square, 400 x 400, with a 20-wide spine of the same height.
            model.Add(New ModelSide(400, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(20, 400, "Spine", SideTypes.Spine))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_CDCover"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "CD Cover"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.CDCover
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_CD
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_CD : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из одной грани
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' A single square side of 400 x 400.
            model.Add(New ModelSide(400, 400, "Front", SideTypes.Front))
            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_CD"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                ' The backslash is a literal character, because VB string literals have no escape
                ' sequences.
                Return "CD\DVD Disc"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.CD
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Класс генерации модели Model3D_MemberCard
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_MemberCard : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из двух граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)

            ' Front and back are both 400 x 300, wider than they are tall.
            model.Add(New ModelSide(400, 300, "Front", SideTypes.Front))
            model.Add(New ModelSide(400, 300, "Back", SideTypes.Back))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_MemberCard"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Membership Card"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.MemberCard
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_DVDCase
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_DVDCase : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из 3 граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' Front and back are 350 x 400, joined by a spine 40 wide and 400 high.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(350, 400, "Back", SideTypes.Back))
            model.Add(New ModelSide(40, 400, "Spine", SideTypes.Spine))

            Return model
        End Function

        ''' <summary>
        '''  Имя модели
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_DVDCase"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "DVD Case"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.DVDCase
            End Get
        End Property
    End Class


    ''' <summary>
    ''' Класс генерации модели Model3D_CDAndDVDCase
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_CDAndDVDCase : Inherits ModelGenerator
        ''' <summary>
        ''' Создание списка из двух сторон
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' Only front and back, with no spine, unlike Model3D_DVDCase.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(350, 400, "Back", SideTypes.Back))

            Return model
        End Function

        ''' <summary>
        '''  Имя модели
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_CDAndDVDCase"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "DVD Disc And Case"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.DVDdiscAndCase
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_SpecialReport
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_SpecialReport : Inherits ModelGenerator
        ''' <summary>
        ''' Создание списка из 1 стороны
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' A single 350 x 400 front.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))

            Return model
        End Function

        ''' <summary>
        '''  Имя модели
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_SpecialReport"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Special Report"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.SpecialReport
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_ThinBook
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_ThinBook : Inherits ModelGenerator

        ''' <summary>
        ''' Создание List из двух граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' Same front as Model3D_BookCover, but with a spine 28 wide instead of 100.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(28, 400, "Spine", SideTypes.Spine))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_ThinBook"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Thin Book"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.ThinBook
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Класс генерации модели Model3D_WideBox
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Model3D_WideBox : Inherits ModelGenerator
        ''' <summary>
        ''' Создание List из трех граней
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function GetModelSides() As List(Of ModelSide)
            Dim model As New List(Of ModelSide)
            ' The spine is 200 x 400, matching the front's height. Top is 200 x 350: the spine's
            ' width by the front's width.
            model.Add(New ModelSide(350, 400, "Front", SideTypes.Front))
            model.Add(New ModelSide(200, 400, "Spine", SideTypes.Spine))
            model.Add(New ModelSide(200, 350, "Top", SideTypes.Top))

            Return model
        End Function

        ''' <summary>
        ''' Имя модели
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_WideBox"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Wide Box"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.WideBox
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A box holding four books: 11 sides in all, made of three box faces plus a spine and a front
    ''' for each book.
    ''' </summary>
    Public Class Model3D_BooksInBox : Inherits ModelGenerator

        Public Overrides Function GetModelSides() As List(Of ModelSide)
            ' Every side is 400 high. Box faces and book fronts are 400 x 400, and each book spine
            ' is 100 wide. Each side name equals its SideTypes name, and the box sides come first,
            ' then books 1 to 4.
            Dim model As New System.Collections.Generic.List(Of ModelSide)

            'Грани коробки
            model.Add(New ModelSide(400, 400, "BoxSide", SideTypes.BoxSide))
            model.Add(New ModelSide(400, 400, "BoxBack", SideTypes.BoxBack))
            model.Add(New ModelSide(400, 400, "BoxTop", SideTypes.BoxTop))
            'модель 1-книги
            model.Add(New ModelSide(100, 400, "Book1Spine", SideTypes.Book1Spine))
            model.Add(New ModelSide(400, 400, "Book1Font", SideTypes.Book1Font))
            'модель 2-книги
            model.Add(New ModelSide(100, 400, "Book2Spine", SideTypes.Book2Spine))
            model.Add(New ModelSide(400, 400, "Book2Font", SideTypes.Book2Font))

            'модель 3-книги
            model.Add(New ModelSide(100, 400, "Book3Spine", SideTypes.Book3Spine))
            model.Add(New ModelSide(400, 400, "Book3Font", SideTypes.Book3Font))
            'модель 4-книги
            model.Add(New ModelSide(100, 400, "Book4Spine", SideTypes.Book4Spine))
            model.Add(New ModelSide(400, 400, "Book4Font", SideTypes.Book4Font))
            Return model
        End Function

        Public Overrides ReadOnly Property ModelName() As String
            Get
                Return "Model3D_BooksInBox"
            End Get
        End Property


        Public Overrides ReadOnly Property ModelTitle() As String
            Get
                Return "Books In Box"
            End Get
        End Property

        Public Overrides ReadOnly Property ModelType() As ModelTypes
            Get
                Return ModelTypes.BooksInBox
            End Get
        End Property
    End Class

End Class
