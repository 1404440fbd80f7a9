Imports SELBETIX.Core.ActionGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib

Imports SELBETIX.Core.ViewModels
Imports SELBETIX.Core.ViewModels.ToolsModels

Namespace Actions.MenuActions
''' <summary>
''' Recreates buffered shapes on this window's canvas. Also inserts copies of buffered models at the
''' front of the models list, named with "Copy" and a number appended.
''' </summary>
Public Class PasteAction
    Inherits NonStackCommandAction(Of EditorWindowState)

    Private canExecuteValue As Boolean = True

#Region "LifeCycle"
    Public Sub New(ByVal actionStateValue As ActionState(Of EditorWindowState))
        MyBase.New(actionStateValue)
    End Sub

#End Region

#Region "ExuCommands"

    Public Function FindCounter(counter As Integer, bufferingModel As CombineModelInstance) As Integer


        For Each Item In GlobalDrawingState.CombineModelSettings.ModelsList

            If (Item.Name = bufferingModel.Name + "Copy" + counter.ToString) Then

                Return FindCounter(counter + 1, bufferingModel)

            End If
        Next


        Return counter


    End Function

#End Region

#Region "Execute Action"

    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of EditorWindowState)) As ExecuteStatus


        With p_actionState.State
            Dim bufferPrimitives As GraphicsBase
            Dim serializedBufferingPrimitivesList As List(Of PropertiesGraphicsBase) = GlobalDrawingState.PopBufferGraphsElements
            If GlobalDrawingState.CombineModelSettings.ModelsList.Count >= 0 Then
                ' counter starts at 1. FindCounter gives the first number from there that no existing
                ' model's name uses after the buffered name plus "Copy". With "BoxCopy1" and
                ' "BoxCopy2" present, the copy of "Box" becomes "BoxCopy3".
                Dim counter As Integer = 1

                ' Buffered models are read in order, and each copy is inserted at position 0. For a
                ' buffer [A,B], the list starts with B then A, mirroring the shapes, which are added
                ' to the canvas end in the same order. Each copy is numbered past the copies already
                ' in the list.
                For Each item In GlobalDrawingState.BufferModel

                    ' The index argument is the list count before this copy is inserted.
                    Dim modelCopy = New CombineModelInstance(item.Name + "Copy" + FindCounter(counter, item).ToString, item.ModelImageSource, GlobalDrawingState.CombineModelSettings.ModelsList.Count, item.ModelSize)

                    modelCopy.ModelAngle = item.ModelAngle
                    modelCopy.OpacityModel = item.OpacityModel
                    modelCopy.ModelScale = item.ModelScale

                    GlobalDrawingState.CombineModelSettings.ModelsList.Insert(0, modelCopy)

                Next
            End If

            ' Existing selection is cleared only when there are shapes to paste. An empty shape
            ' buffer leaves the canvas selection as it was.
            If serializedBufferingPrimitivesList.Count > 0 Then
                HelperFunctions.UnselectAll(.EditorWindowControl.DrawCanvas)
            End If

            For Each serializedBufferPrimitives In serializedBufferingPrimitivesList
                bufferPrimitives = serializedBufferPrimitives.CreateGraphics(.EditorWindowControl.DrawCanvas)
                ' Each shape is shifted so its content bounds start at (0,0). Bounds at left 120,
                ' top 80 give a move of (-120,-80).
                bufferPrimitives.Move(-bufferPrimitives.ContentBounds.Left, -bufferPrimitives.ContentBounds.Top)

                .EditorWindowControl.DrawCanvas.Add(bufferPrimitives)

            Next


            ' Model selection is cleared last, after the copies are inserted.
            If GlobalDrawingState.CombineModelSettings IsNot Nothing Then
                GlobalDrawingState.CombineModelSettings.UnselectAll()
            End If

        End With
    End Function

#End Region

#Region "Properties"

#Region "BaseAction"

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
            Return "PasteAction"
        End Get
    End Property

#End Region
#End Region

End Class
End Namespace
