Imports SELBETIX.Core.ViewModels.PreviewModel

Namespace ViewModels
    ''' <summary>
    ''' Connects the current 3D model to the shared settings store, using CurrentModelTitel as the
    ''' key.
    ''' </summary>
    Public Class PreviewViewModel
        Inherits BaseViewModel

#Region " Properties "

        ''' <summary>
        ''' Starts with the ScrollNW cursor. Every assignment notifies, even when the same cursor is
        ''' assigned again.
        ''' </summary>
        Private f_cursor As System.Windows.Input.Cursor = System.Windows.Input.Cursors.ScrollNW
        Public Property CursorModel() As System.Windows.Input.Cursor
            Get
                Return f_cursor
            End Get
            Set(ByVal value As System.Windows.Input.Cursor)
                f_cursor = value
                NotifyPropertyChanged("CursorModel")
            End Set
        End Property

        Private f_currentModel3D As Model3dViewModel
        Public Property CurrentModel3D() As Model3dViewModel
            Get
                Return f_currentModel3D
            End Get
            Set(value As Model3dViewModel)
                If value IsNot f_currentModel3D Then
                    f_currentModel3D = value
                    NotifyPropertyChanged("CurrentModel3D")
                End If
            End Set
        End Property

        Private f_currentModelTitel As String
        Public Property CurrentModelTitel() As String
            Get
                Return f_currentModelTitel
            End Get
            Set(value As String)
                If value IsNot f_currentModelTitel Then
                    f_currentModelTitel = value
                    NotifyPropertyChanged("CurrentModelTitel")
                End If
            End Set
        End Property

        ''' <summary>
        ''' Keeps the last settings found. If the title has no entry, Nothing is
        ''' returned. A Nothing title makes ContainsKey throw
        ''' ArgumentNullException.
        ''' </summary>
        Private f_currentmodelSettings As ModelSettingsProperty
        Public ReadOnly Property CurrentModelSettings() As ModelSettingsProperty
            Get
                If ModelSettingsDictionary.ContainsKey(CurrentModelTitel) Then
                    f_currentmodelSettings = ModelSettingsDictionary.Item(CurrentModelTitel)
                Else
                    f_currentmodelSettings = Nothing
                End If
                Return f_currentmodelSettings
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Stores the settings of the current model in the shared Model Settings Dictionary, keyed by the model title,
        ''' so that they can be transferred to the next page
        ''' </summary>
        Public Function AddModelSettings()
            ' Replaces any existing entry for the title, so the latest snapshot wins.
            ' CurrentModel3D and CurrentModelTitel must not be Nothing. The function has no
            ' declared type and always returns Nothing.
            If ModelSettingsDictionary.ContainsKey(CurrentModelTitel) Then
                ModelSettingsDictionary.Item(CurrentModelTitel) = New ModelSettingsProperty(CurrentModel3D)
            Else
                ModelSettingsDictionary.Add(CurrentModelTitel, New ModelSettingsProperty(CurrentModel3D))
            End If

            Return Nothing
        End Function

    End Class
End Namespace
