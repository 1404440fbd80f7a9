' Lets a ribbon combo box choose the brush effect used for drawing: selecting an entry builds a
' ChangeBrushEffectAction from an ActionState naming that effect and executes it at once. The five
' parameter properties produce such a state afresh on every read and ignore writes. The selected
' index alone picks the effect, so the combo box item order must match the Select Case order.
Imports SELBETIX.Core
Imports SELBETIX.Core.DrawingGenerals
Imports SELBETIX.Core.Actions.ActionStates
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.MenuActions

Namespace Controls.PanelUserControls

    Partial Public Class BrushPanel

        Public Sub New()
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Each read builds a new ActionState naming Brighten; the setter discards any value, so
        ''' this acts as a read-only source. The four properties below follow the same pattern for
        ''' Darken, AddRed, AddGreen and AddBlue.
        ''' </summary>
        Public Property SelectBrightenParameter() As ActionState(Of GlobalDrawingActionState)
            Get
                Dim v_ReturnedActionParameter As New ActionState(Of GlobalDrawingActionState)
                v_ReturnedActionParameter.State.SelectedBrushEffect = BrushEffects.Brighten
                Return v_ReturnedActionParameter
            End Get
            Set(ByVal value As ActionState(Of GlobalDrawingActionState))

            End Set
        End Property

        Public Property SelectDarkenParameter() As ActionState(Of GlobalDrawingActionState)
            Get
                Dim v_ReturnedActionParameter As New ActionState(Of GlobalDrawingActionState)
                v_ReturnedActionParameter.State.SelectedBrushEffect = BrushEffects.Darken
                Return v_ReturnedActionParameter
            End Get
            Set(ByVal value As ActionState(Of GlobalDrawingActionState))

            End Set
        End Property


        Public Property SelectAddRedParameter() As ActionState(Of GlobalDrawingActionState)
            Get
                Dim v_ReturnedActionParameter As New ActionState(Of GlobalDrawingActionState)
                v_ReturnedActionParameter.State.SelectedBrushEffect = BrushEffects.AddRed
                Return v_ReturnedActionParameter
            End Get
            Set(ByVal value As ActionState(Of GlobalDrawingActionState))

            End Set
        End Property


        Public Property SelectAddGreenActionParameter() As ActionState(Of GlobalDrawingActionState)
            Get
                Dim v_ReturnedActionParameter As New ActionState(Of GlobalDrawingActionState)
                v_ReturnedActionParameter.State.SelectedBrushEffect = BrushEffects.AddGreen
                Return v_ReturnedActionParameter
            End Get
            Set(ByVal value As ActionState(Of GlobalDrawingActionState))

            End Set
        End Property


        Public Property SelectAddBlueActionParameter() As ActionState(Of GlobalDrawingActionState)
            Get
                Dim v_ReturnedActionParameter As New ActionState(Of GlobalDrawingActionState)
                v_ReturnedActionParameter.State.SelectedBrushEffect = BrushEffects.AddBlue
                Return v_ReturnedActionParameter
            End Get
            Set(ByVal value As ActionState(Of GlobalDrawingActionState))

            End Set
        End Property


        Private Sub RibbonComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs)

            ' Sender is assumed to be the ribbon combo box; the assignment converts it without a
            ' type check.
            Dim cbEffects As VELDATIX.Ribbon.RibbonComboBox = sender
            Dim iActionToExecute As IAction = Nothing
            Dim iActionList As IAction() = Nothing

            ' Index 0 is Brighten, 1 Darken, 2 AddRed, 3 AddGreen, 4 AddBlue. Any other index,
            ' such as -1 when the selection is cleared, matches no case.
            Select Case cbEffects.SelectedIndex
                Case 0
                    iActionList = New IAction() {New ChangeBrushEffectAction(SelectBrightenParameter)}
                Case 1
                    iActionList = New IAction() {New ChangeBrushEffectAction(SelectDarkenParameter)}
                Case 2
                    iActionList = New IAction() {New ChangeBrushEffectAction(SelectAddRedParameter)}
                Case 3
                    iActionList = New IAction() {New ChangeBrushEffectAction(SelectAddGreenActionParameter)}
                Case 4
                    iActionList = New IAction() {New ChangeBrushEffectAction(SelectAddBlueActionParameter)}
            End Select

            ' The list stays Nothing for an unmatched index, so nothing runs; otherwise its single
            ' action executes immediately.
            If iActionList IsNot Nothing Then
                For Each iActionToExecute In iActionList
                    iActionToExecute.ExecuteAction()
                    iActionToExecute = Nothing
                Next

            End If

        End Sub


    End Class


End Namespace
