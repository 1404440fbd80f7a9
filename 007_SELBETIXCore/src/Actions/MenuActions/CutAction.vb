' Moves the canvas selection and the selected combine models into the GlobalDrawingState buffer,
' then removes them from the editor. This is the cut half of a cut and paste pair with
' PasteAction. Shapes are serialized and pushed before DeleteSelectionIndex runs, so the buffer is
' built from the selection as it was before removal. The models removed from ModelsList are
' exactly the ones just placed in BufferModel, so the buffer and the removal stay in step.
Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports System.Linq
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports SELBETIX.Core.ViewModels

Namespace Actions.MenuActions


Public Class CutAction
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
            ' This one selection read drives two things: what is buffered, and whether anything is
            ' cut at all.
            Dim selectedElementCollection As List(Of GraphicsBase) = HelperFunctions.GetSelectedGraphicCollection(.EditorWindowControl.DrawCanvas)

            Dim serializedGraphicsPrimitivesList As New List(Of PropertiesGraphicsBase)
            For Each element In selectedElementCollection
                serializedGraphicsPrimitivesList.Add(element.CreateSerializedObject())
            Next
            ' Models are buffered and removed, and the canvas selection is deleted, only when at least
            ' one shape is selected. With no shape selected, BufferModel keeps its previous contents.
            If serializedGraphicsPrimitivesList.Count > 0 Then

                GlobalDrawingState.PushBufferGraphsElements(serializedGraphicsPrimitivesList)
                If GlobalDrawingState.CombineModelSettings.ModelsList.Count <> 0 Then
                    GlobalDrawingState.BufferModel = (From item In GlobalDrawingState.CombineModelSettings.ModelsList Where item.IsSelected = True Select item).ToList
                End If


                ' Deletion comes after both buffers are filled, so the same selection feeds them
                ' before it is cleared.
                HelperFunctions.DeleteSelectionIndex(.EditorWindowControl.DrawCanvas)

            End If

            ' The loop walks BufferModel, not ModelsList. BufferModel is a separate list made by
            ' ToList, so removing from ModelsList does not change the collection being iterated.
            ' Requiring a non-empty shape selection matches the block above. When no shape is
            ' selected, BufferModel may hold an older buffer, and those models are left in place.
            If (GlobalDrawingState.CombineModelSettings.ModelsList.Count <> 0) AndAlso serializedGraphicsPrimitivesList.Count > 0 Then
                For Each Item As CombineModelInstance In GlobalDrawingState.BufferModel


                    ' Each buffered model is removed as itself, wherever it stands in the list.
                    GlobalDrawingState.CombineModelSettings.ModelsList.Remove(Item)
                Next

            End If

        End With

    End Function

#End Region

#Region "Properties"

#Region "BaseAction"

    ''' <summary>
    ''' canExecuteValue is set only at its declaration, so the command is always enabled.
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
            Return "CutActionName"
        End Get
    End Property

#End Region
#End Region
End Class
End Namespace
