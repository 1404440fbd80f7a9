Namespace Actions.ActionStates
    <Serializable()> Public Class ModelSidesSettings
        Inherits AdditionalPanelState

        Property ModelName As String
        Property ModelSides As List(Of ModelSide)

        ''' <summary>
        ''' Makes copy of current state, for state component, excluding the image 
        ''' </summary>
        ''' <param name="stateObj">Source state for copying</param>
        ''' <returns></returns>
        ''' <remarks>E.g. is used in Redo/Undo</remarks>
        Public Overrides Function Copy(ByVal stateObj As IActionState) As IActionState
            If stateObj Is Nothing Then
                stateObj = New ModelSidesSettings
            End If


            MyBase.Copy(stateObj)

            CType(stateObj, ModelSidesSettings).ModelName = Me.ModelName
            ' New list holding the same elements, so adding or removing sides in one state leaves
            ' the other's list alone. A Nothing ModelSides throws ArgumentNullException here.
            CType(stateObj, ModelSidesSettings).ModelSides = New List(Of ModelSide)(Me.ModelSides)
            Return CType(stateObj, ModelSidesSettings)

        End Function
    End Class
End Namespace
