' Holds window-wide state: the editor window in use, a short list of recent paths, and flags for
' tool selection, enabled state and the combine option. Selecting an editor window restores that
' window's last shown layer through its LayersVM. SelectTool defers to IsEnable while the tools
' are disabled. Each setter reports its change by name through NotifyPropertyChanged.
Imports System.Collections.ObjectModel
Imports System.Drawing.Printing
Imports SELBETIX.Core.Controls
Imports SELBETIX.Core.Windows
Imports SELBETIX.Core.Actions

Namespace ViewModels
    Public Class MainViewModel
        Inherits BaseViewModel


#Region "Variables"
        Private _selectedEditoWindow As SELBETIX.Core.Windows.IEditorWindow

        Private _resentList As New ObservableCollection(Of String)

        Private _selectTools As Boolean = True

        Private _isEnable As Boolean = True

        Private _enableCombine As Boolean = False

#End Region
#Region "Public Properties"
        ''' <summary>
        ''' Property of instance of selected editor window
        ''' </summary>
        ''' <value>Instance of editor window</value>
        ''' <returns>return instance of editor window</returns>
        Public Property SelectedEditoWindow() As SELBETIX.Core.Windows.IEditorWindow
            Get
                Return Me._selectedEditoWindow

            End Get
            Set(ByVal value As SELBETIX.Core.Windows.IEditorWindow)
                Me._selectedEditoWindow = value
                ' The value is used without a check, so assigning Nothing throws
                ' NullReferenceException. Reassigning SelectedLayer reruns its setter, which shows
                ' that layer and hides the ones after it.
                If Me._selectedEditoWindow.LayersVM.SelectedLayerForScreen IsNot Nothing Then
                    Me._selectedEditoWindow.LayersVM.SelectedLayer = Me._selectedEditoWindow.LayersVM.SelectedLayerForScreen
                End If
                NotifyPropertyChanged("SelectedEditoWindow")
            End Set
        End Property

        ''' <summary>
        ''' property of selectred tool on ribbon
        ''' </summary>
        ''' <value>returns String</value>
        ''' <returns>returns String</returns>
        Public ReadOnly Property SelectedTool() As String
            Get
                ' Read from GlobalDrawingState on each access; this class never reports a change
                ' for it.
                Return GlobalDrawingState.ToolType.ToString
            End Get
        End Property


        Public Property RecentList() As ObservableCollection(Of String)
            Get
                Return Me._resentList
            End Get
            Set(ByVal value As ObservableCollection(Of String))
                _resentList = value
                NotifyPropertyChanged("RecentList")
            End Set
        End Property

        Public Property SelectTool() As Boolean
            Get
                Return Me._selectTools

            End Get
            Set(ByVal value As Boolean)
                ' Turning the tool on while disabled enables the view instead and leaves
                ' _selectTools unchanged, though a SelectTool change is still reported.
                If value And Not Me.IsEnable Then

                    Me.IsEnable = True

                    NotifyPropertyChanged("SelectTool")
                Else
                    Me._selectTools = value
                    NotifyPropertyChanged("SelectTool")
                End If
            End Set
        End Property

        Public Property IsEnable() As Boolean
            Get
                Return Me._isEnable
            End Get
            Set(ByVal value As Boolean)
                Me._isEnable = value
                NotifyPropertyChanged("IsEnable")
            End Set
        End Property

        Public Property EnableCombine() As Boolean
            Get
                Return Me._enableCombine
            End Get
            Set(ByVal value As Boolean)
                Me._enableCombine = value

                NotifyPropertyChanged("EnableCombine")

            End Set
        End Property

#End Region
        Public Sub AddToRecent(ByVal path As String)
            ' Exact matches are ignored, so a path already listed keeps its place.
            If Me.RecentList.Contains(path) Then Return
            ' Below five entries, new paths go to the end. At five or more, the new path goes to
            ' the front and the entry pushed to index 5 is dropped. Example: [a,b,c,d,e] plus f
            ' gives [f,a,b,c,d].
            If RecentList.Count >= 5 Then
                RecentList.Insert(0, path)
                RecentList.RemoveAt(5)
            Else
                RecentList.Add(path)
            End If

        End Sub
    End Class
End Namespace
