' Copies the current canvas selection and the selected combine models into the shared buffer on
' GlobalDrawingState, which PasteAction reads later. Shapes are stored as serialized properties
' objects, not as live graphics. Models are stored as a new filtered list of the selected
' instances. As a non-stack command, it inherits Undo and Redo that return NotImplemented.
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Linq
Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.ViewModels.ToolsModels

Namespace Actions.MenuActions
Public Class CopyAction
    Inherits NonStackCommandAction(Of EditorWindowState)

    Private canExecuteValue As Boolean = True
#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub
#End Region

#Region "Execute Action"
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of EditorWindowState)) As ExecuteStatus

        With p_actionState.State

            Dim selectedElementCollection As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(.EditorWindowControl.DrawCanvas)
            ' BufferModel is replaced only when the models list has entries. If no model is
            ' selected, the filter yields an empty list, and that empty list still replaces the
            ' old buffer.
            If GlobalDrawingState.CombineModelSettings.ModelsList.Count <> 0 Then
                GlobalDrawingState.BufferModel = (From item In GlobalDrawingState.CombineModelSettings.ModelsList Where item.IsSelected = True Select item).ToList
            End If
            Dim serializedGraphicsPrimitivesList As New List(Of PropertiesGraphicsBase)

            For Each element In selectedElementCollection
                serializedGraphicsPrimitivesList.Add(element.CreateSerializedObject())
            Next

            ' The shape buffer is pushed only when at least one shape is selected. Copying with no
            ' shape selected keeps the earlier shapes for paste, even though BufferModel may
            ' already have changed above.
            If serializedGraphicsPrimitivesList.Count > 0 Then
                GlobalDrawingState.PushBufferGraphsElements(serializedGraphicsPrimitivesList)
            End If
        End With
    End Function

#End Region

#Region "Properties"

#Region "BaseAction"

    ''' <summary>
    ''' canExecuteValue is set only at its declaration, so this is always True.
    ''' </summary>
    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String
        Get
            Return ActionName
        End Get
    End Property
    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "CopyAction"
        End Get
    End Property

#End Region
#End Region

End Class


End Namespace
