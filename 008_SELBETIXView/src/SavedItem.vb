''' <summary>
''' Pairs a file path with a main window and a model-settings object, each held in a private field
''' behind a get/set property that stores and returns the value unchecked, so Nothing or an empty
''' path passes straight through.
''' </summary>
Friend Class SavedItem

#Region "Declaration"
    Private f_filePath As String
    Private f_mainWindow As MainWindow
    Private f_modelSettings As SELBETIX.Core.ViewModels.PreviewModel.ModelSettingsProperty
#End Region

#Region "New"
    ''' <summary>
    ''' With this constructor all three properties stay Nothing until they are set.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Stores the arguments through the properties, not the fields directly.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal main As MainWindow, ByVal settings As SELBETIX.Core.ViewModels.PreviewModel.ModelSettingsProperty)
        FilePath = path
        MainWindowP = main
        Me.ModelSettings = settings
    End Sub
#End Region

#Region "Properties"
    Property FilePath As String
        Get
            Return f_filePath
        End Get
        Set(value As String)
            f_filePath = value
        End Set
    End Property

    Property MainWindowP As MainWindow
        Get
            Return f_mainWindow
        End Get
        Set(value As MainWindow)
            f_mainWindow = value
        End Set
    End Property

    Property ModelSettings As SELBETIX.Core.ViewModels.PreviewModel.ModelSettingsProperty
        Get
            Return f_modelSettings
        End Get
        Set(value As SELBETIX.Core.ViewModels.PreviewModel.ModelSettingsProperty)
            f_modelSettings = value
        End Set
    End Property

#End Region

End Class
