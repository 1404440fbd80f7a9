' Keeps one application-wide dictionary that maps a model title to its ModelSettingsProperty. As a
' module member it is shared by every caller, and PreviewViewModel reads and fills it by
' CurrentModelTitel. Replacing the dictionary raises no notification.
Imports SELBETIX.Core.ViewModels.PreviewModel

Namespace ViewModels
    Public Module PreviewDictionary

        Private f_modelSettings As New Dictionary(Of String, ModelSettingsProperty)
        Public Property ModelSettingsDictionary() As Dictionary(Of String, ModelSettingsProperty)
            Get
                Return f_modelSettings
            End Get
            Set(value As Dictionary(Of String, ModelSettingsProperty))
                If value IsNot f_modelSettings Then
                    f_modelSettings = value
                End If
            End Set
        End Property

    End Module
End Namespace
