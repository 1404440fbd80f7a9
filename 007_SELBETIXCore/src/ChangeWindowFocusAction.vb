Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.ActionStates
Imports DrawToolsLib
Imports SELBETIX.Core.Windows
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Controls
Imports SELBETIX.Core.Actions.EditorFieldActions
Imports SELBETIX.Core.SetParametersActions
Imports SELBETIX.Core.SetParametersStates

''' ---------------------------------------------------------------------------------------------
''' <summary>
'''     Window focus change action.
''' </summary>
''' <remarks>
'''     Gets last choosen item properties and changes current window focus.
''' </remarks>
''' ---------------------------------------------------------------------------------------------
''' <summary>
''' This brings one editor window to the front and deactivates the others. It also clears the
''' selection in inactive windows and loads the active window's selected styles into the global
''' text and shape models.
''' </summary>
Public Class ChangeWindowFocusAction
    Inherits NonStackCommandAction(Of EditorWindowWithContainerState)

    ''' <summary>
    ''' Only two z-index levels are used: the focused window sits at 2 and every other window at
    ''' 1.
    ''' </summary>
    Private Const LOST_FOCUS_WINDOW_ZINDEX As Integer = 1
    Private Const GOT_FOCUS_WINDOW_ZINDEX As Integer = 2

    Private canExecuteValue As Boolean = True

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Change window focus action.
    ''' </summary>
    ''' <param name="actionStateValue">Action state value. <see cref="ActionState(Of CurrentShapeState)">ActionState</see>.</param>
    ''' --------------------------------------------------------------------------------
    Public Sub New(ByVal actionStateValue As ActionState(Of EditorWindowWithContainerState))
        MyBase.New(actionStateValue)
    End Sub

    Public Overrides ReadOnly Property IsCanExecuteAction() As Boolean
        Get
            Return canExecuteValue
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return ActionName
        End Get
    End Property

    ''' <inheritdoc/>
    Public Shared ReadOnly Property ActionName() As String
        Get
            Return "ChangeWindowFocusAction"
        End Get
    End Property

    ''' --------------------------------------------------------------------------------
    ''' <summary>
    '''     Perform action.
    ''' </summary>
    ''' <param name="p_actionState">Action state. <see cref="ActionState(Of CurrentShapeState)"/>ActionState</param>
    ''' <returns><see cref="ActionGenerals.ExecuteStatus">ExecuteStatus</see></returns>
    ''' <remarks>
    '''     Uses <see cref="DrawToolsLib.HelperFunctions.GetSelectedGraphicCollection">HelperFunctions</see>.
    ''' </remarks>
    ''' --------------------------------------------------------------------------------
    Public Overrides Function ExecuteActionEvent(ByRef p_actionState As ActionState(Of EditorWindowWithContainerState)) As ExecuteStatus
        With p_actionState.State

            ' Making active field the only one on the top
            ' and moving all other below it.
            Dim window As EditorWindowUIControl

            ' Every window at the focused level is demoted, so no window is left at 2 after
            ' this loop. Every child must be an EditorWindowUIControl, or the loop throws
            ' InvalidCastException.
            For Each window In .FieldContainer.Children
                If Panel.GetZIndex(window) = GOT_FOCUS_WINDOW_ZINDEX Then
                    Panel.SetZIndex(window, LOST_FOCUS_WINDOW_ZINDEX)

                    'Deactivating window
                    window.ActivateWindow(False)
                End If
            Next

            'New window selection code for adding shapes in it depending on which was selected last
            If Panel.GetZIndex(CType(.EditorWindowControl, EditorWindowUIControl)) <> GOT_FOCUS_WINDOW_ZINDEX Then
                ' If the target window was on top, the loop above has already demoted and
                ' deactivated it, so here it is raised and activated again.
                Panel.SetZIndex(CType(.EditorWindowControl, EditorWindowUIControl), GOT_FOCUS_WINDOW_ZINDEX)

                'Activating current window
                .EditorWindowControl.ActivateWindow(True)
            End If

            'End of New window selection code

            ' Unselect graphics in inactive windows
            ' and take styles from selected graphics in the active window
            Dim wnd As EditorWindowUIControl
            ' Styles are read as ChangeTool reads them, so the clicked graphics keep theirs.
            GlobalDrawingState.f_isReadingTool = True
            Try
            ' This is a second pass over the same children, made after the z-order change.
            ' Every child must again be an EditorWindowUIControl.
            For Each wnd In .FieldContainer.Children
                If (Not (wnd.IsActive)) Then
                    HelperFunctions.UnselectAll(wnd.DrawCanvas)
                Else
                    ' The selected collection is fetched again for each item. With several
                    ' selected graphics, the last matching one wins, because each one
                    ' overwrites the same global model.
                    For i As Integer = 0 To HelperFunctions.GetSelectedGraphicCollection(wnd.DrawCanvas).Count - 1
                        Dim selGraphicObject As GraphicsBase = HelperFunctions.GetSelectedGraphicCollection(wnd.DrawCanvas).Item(i)

                        'Setting text style
                        If TypeOf selGraphicObject Is GraphicsText Then
                            ' Text graphics feed only the text model.
                            GlobalDrawingState.TextModel.BackgroundColor = CType(selGraphicObject, GraphicsText).ObjectFillColor
                            GlobalDrawingState.TextModel.ForegroundColor = CType(selGraphicObject, GraphicsText).ObjectColor
                            GlobalDrawingState.TextModel.StrokeColor = CType(selGraphicObject, GraphicsText).StrokeColor
                            GlobalDrawingState.TextModel.StrokeThickness = CType(selGraphicObject, GraphicsText).StrokeThickness
                            GlobalDrawingState.TextModel.Font = New FontFamily(CType(selGraphicObject, GraphicsText).TextFontFamilyName)
                            GlobalDrawingState.TextModel.FontSize = CType(selGraphicObject, GraphicsText).TextFontSize
                            ' Bold and Italic are true only for exactly the Bold weight and
                            ' the Italic style. Any other weight or style reads as False.
                            GlobalDrawingState.TextModel.Bold = CType(selGraphicObject, GraphicsText).TextFontWeight.Equals(FontWeights.Bold)
                            GlobalDrawingState.TextModel.Italic = CType(selGraphicObject, GraphicsText).TextFontStyle.Equals(FontStyles.Italic)

                        End If

                        ' Only these shape types feed the shape model. A text graphic is
                        ' skipped here after its text style has been copied.
                        If (Not (TypeOf (selGraphicObject) Is GraphicsEllipse) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsPolygon) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsRectangle) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsLine) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsArrow) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsCheckMark) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsRoundedSquare) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsStar) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsNoSign) AndAlso Not (TypeOf (selGraphicObject) Is GraphicsRegistrationTarget) AndAlso Not (TypeOf (selGraphicObject) Is AdditionalShapes.Shapes.ThumbTaskAdditionalShape)) Then
                            Continue For
                        End If

                        'Setting shape style
                        GlobalDrawingState.ShapeModel.BackgroundColor = selGraphicObject.ObjectFillColor
                        GlobalDrawingState.ShapeModel.BorderColor = selGraphicObject.ObjectColor
                        GlobalDrawingState.ShapeModel.BorderThickness = selGraphicObject.LineWidth

                    Next
                End If
            Next
            Finally
                GlobalDrawingState.f_isReadingTool = False
            End Try
        End With
        ' Success is always returned, because no step above returns early.
        Return ExecuteStatus.DoneSuccess
    End Function

End Class
