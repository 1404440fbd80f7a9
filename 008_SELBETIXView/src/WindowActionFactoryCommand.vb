' Turns named commands from the WPF views into core-library actions and runs them. A XAML markup
' extension supplies the object itself as the ICommand. Each invocation passes a
' CommandParameterObject: its name picks a branch, and its base object (a main window, editor
' window, combine window, editor field or model settings panel) supplies the parameters the
' actions are built from. Most branches fill an array of IAction that runs in order once the
' branch is done; a few act on the view directly. The shared MainWindow property carries the
' window that the star-sides dialog's close handler passes when it reselects the star tool.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Threading
Imports SELBETIX.Core
Imports SELBETIX.Core.Actions
Imports SELBETIX.Core.Actions.EditorFieldActions
Imports SELBETIX.Core.Actions.Edit
Imports SELBETIX.Core.Actions.MenuActions
Imports SELBETIX.Core.GlobalDrawingState
Imports SELBETIX.Core.ModelSide
Imports SELBETIX.Core.Windows
Imports SELBETIX.View.Controls.AdditionalShapes.Dialogs
Imports SELBETIX.View.Controls.EditorWindows
Imports SELBETIX.View.Controls.UIControls

''' <summary>
''' Used in XAML as a markup extension and as the command of the bound control. Each markup use
''' makes its own instance, so the instance fields belong to that use, while the Shared properties
''' hold one value for every instance.
''' </summary>
Public Class WindowActionFactoryCommand
    Inherits MarkupExtension
    Implements ICommand

#Region "Properites"

    ''' <summary>
    ''' Backing field for the shared MainWindow property. Being Shared, whatever one instance or
    ''' caller stores here is seen by all instances.
    ''' </summary>
    Private Shared f_mainWindow As MainWindow

    ''' <summary>
    ''' Inside this class, a bare MainWindow in an expression means this property, not the type. So
    ''' the star dialog's close handler passes whatever window was last stored here, or Nothing if
    ''' none was.
    ''' </summary>
    Public Shared Property MainWindow As MainWindow
        Get
            Return f_mainWindow
        End Get
        Set(ByVal value As MainWindow)
            f_mainWindow = value
        End Set
    End Property

    ''' <summary>
    ''' Shared backing field, so one editor window value is common to every instance of the command.
    ''' </summary>
    Private Shared f_editorWindow As EditorWindow
    Public Shared Property EditorWindow As EditorWindow
        Get
            Return f_editorWindow
        End Get
        Set(ByVal value As EditorWindow)
            f_editorWindow = value
        End Set
    End Property

    ''' <summary>
    ''' Private field that starts True and is not assigned anywhere in this class, so CanExecute
    ''' returns True for every parameter.
    ''' </summary>
    Dim canExecuteValue As Boolean = True
    Public _fileManager As FileManager
    ''' <summary>
    ''' Ignores the parameter. Execute repeats its own type checks, so an unsuitable parameter is
    ''' still turned away there rather than here.
    ''' </summary>
    Public Function CanExecute(ByVal parameter As Object) As Boolean Implements ICommand.CanExecute
        Return canExecuteValue
    End Function

    ''' <summary>
    ''' Per-instance window reference. In this class only the text-tool branch of Execute sets it,
    ''' to the main window that issued that command.
    ''' </summary>
    Public f_currentInstance As MainWindow
    Public Property CurrentInstance As MainWindow
        Get
            Return f_currentInstance
        End Get
        Set(ByVal value As MainWindow)
            f_currentInstance = value
        End Set
    End Property
    Public _Timer As DispatcherTimer = New DispatcherTimer

    ''' <summary>
    ''' Required by ICommand. This class never raises it, which fits a CanExecute result that does
    ''' not change.
    ''' </summary>
    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

#End Region

    ''' <summary>
    ''' Moves focus to the given editor window by building one ChangeWindowFocusAction from that
    ''' window's container parameter and running it at once. The model preview branch of Execute
    ''' calls it for each linked window before taking that window's snapshot.
    ''' </summary>
    Public Sub ChangeActivewindow(edit As EditorWindow)
        Dim actionItem As IAction = Nothing
        Dim changeWindowFocusActions As IAction() = Nothing

        ' A Nothing window makes the method return without building or running any action.
        If edit IsNot Nothing Then
            changeWindowFocusActions = New IAction() {
                                   New ChangeWindowFocusAction(edit.EditorWindowWithContainerParameter())
                                   }
            If changeWindowFocusActions IsNot Nothing Then
                For Each actionItem In changeWindowFocusActions
                    actionItem.ExecuteAction()
                    actionItem = Nothing
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Runs nothing, and throws nothing of its own, in these cases: the parameter is not a
    ''' CommandParameterObject; the name matches no Case; or the base object is not the type the
    ''' branch expects. Most branches only fill actionsToRun, which runs after the
    ''' Select. Three branches do their work inline: closing the combine view, the star-sides dialog
    ''' and the preview snapshots.
    ''' </summary>
    Public Sub Execute(ByVal parameter As Object) Implements ICommand.Execute

        ' A parameter that is Nothing or of any other type falls through silently. The command
        ' name and base object are only read once the parameter is known to be a
        ' CommandParameterObject.
        If CanExecute(parameter) AndAlso parameter IsNot Nothing AndAlso TypeOf parameter Is CommandParameterObject Then
            Dim actionItem As IAction = Nothing
            Dim actionsToRun As IAction() = Nothing

            ' The name picks the branch below; it has to equal one of the Case strings, which are
            ' not uniform (some end in Name, some in Action, some have neither).
            Dim commandName As String = CType(parameter, CommandParameterObject).CommandName
            ' The base object is the view that raised the command. Every branch tests its type
            ' before casting, so a mismatched object leaves actionsToRun as Nothing.
            Dim obj As Object = CType(parameter, CommandParameterObject).ParametersBaseObject
            ' At most one Case runs. Its actions, if any, run after End Select, in the order they
            ' appear in the array.
            Select Case commandName

                ' Merges the background of the editor described by the main window's editor
                ' parameter. Only a MainWindow base object is accepted.
                Case "MergeBackgroundActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                    New MergeBackgroundAction(CType(obj, MainWindow).EditorWindowParameter)
                       }

                    End If

                ' Puts the text panel into the additional panel without changing the drawing tool;
                ' SelectTextActionName below does both.
                Case "AddTextPanelIntoAdditionalPanelAction"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                    New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddTextPanelIntoAdditionalPanelActionParameter)
                       }

                    End If
                ' Leaves actionsToRun as Nothing, so nothing runs after the Select for
                ' this command.
                Case "CloseEditorWindowAction"
                    ' Only a CombineWindow is handled. It is removed from its parent and the main
                    ' window gets an empty panel in its place.
                    If (TypeOf obj Is CombineWindow) Then
                        ' Starts the upward walk from the combine window itself. The walk ends
                        ' only on a MainWindow, so the combine window must be hosted inside one in
                        ' the visual tree.
                        Dim ancestor = CType(obj, UIElement)
                        ' Each step moves one level up through VisualTreeHelper.GetParent until
                        ' the ancestor is the MainWindow whose CombineWnd slot is cleared below.
                        Do Until TypeOf ancestor Is MainWindow
                            ancestor = VisualTreeHelper.GetParent(ancestor)
                        Loop
                        ' The prompt appears only when the combine window reports unsaved changes;
                        ' otherwise the else branch closes it at once.
                        If CType(obj, CombineWindow).IsChanged Then
                            ' Yes saves before closing, No closes without saving, and Cancel keeps
                            ' the window open.
                            Dim res = MessageBox.Show("Save combine image?", "Close", MessageBoxButton.YesNoCancel)
                            ' Starts True so that answering No still lets the window close; only a
                            ' Yes answer can turn it False, through SaveImage.
                            Dim isSave = True
                            ' SaveImage's Boolean result decides whether closing goes ahead. If
                            ' the save returns False, the window stays open with its changes.
                            If res = MessageBoxResult.Yes Then
                                isSave = CType(obj, CombineWindow).SaveImage()
                            End If
                            ' Not binds tighter than And, so this reads as (answer is not Cancel)
                            ' And isSave. Example: No gives True And True and closes; Yes with a
                            ' failed save gives True And False and keeps the window; Cancel gives
                            ' False.
                            If Not res = MessageBoxResult.Cancel And isSave Then
                                ' The combine window's Parent must be a Panel for this cast to
                                ' succeed. Removing it from Children takes it off screen before
                                ' the main window's reference is cleared.
                                CType(obj.Parent, Panel).Children.Remove(obj)
                                CType(ancestor, MainWindow).CombineWnd = Nothing
                                ' Only this path clears the shared model list; the unchanged path
                                ' below leaves it as it is.
                                CombineModelSettings.ModelsList.Clear()
                                CType(ancestor, MainWindow).AddEmptyPanel()
                            End If
                        Else
                            ' Same steps as the saved path, except that the shared combine model
                            ' list is not cleared.
                            CType(obj.Parent, Panel).Children.Remove(obj)
                            CType(ancestor, MainWindow).CombineWnd = Nothing
                            CType(ancestor, MainWindow).AddEmptyPanel()
                        End If
                    End If
                ' Shows the brush panel only. SelectBrushActionName further down also switches the
                ' tool to the brush before showing the same panel.
                Case "AddBrushPanelIntoAdditionalPanelActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                    New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddBrushPanelIntoAdditionalPanelActionParameter)
                                                   }
                    End If

                ' Minimize and maximize/restore act on the editor window that raised the command,
                ' built from its own action parameter.
                Case "MinimizeEditorWindowAction"
                    If (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                                   New MinimizeEditorWindowAction(CType(obj, EditorWindow).EditorWindowActionParameter())
                                                   }

                    End If

                Case "MaximizeRestoreEditorWindowAction"
                    If (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                                   New MaximizeRestoreEditorWindowAction(CType(obj, EditorWindow).EditorWindowActionParameter())
                                                   }

                    End If

                ' The same focus change ChangeActivewindow performs, but triggered from an editor
                ' window's own binding.
                Case "ChangeWindowFocusAction"
                    If (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeWindowFocusAction(CType(obj, EditorWindow).EditorWindowWithContainerParameter())
                                                   }

                    End If

                ' Rectangle drawing runs in three commands, Start, Draw and Stop, each raised with
                ' the ResizableEditorField as base object. Every call builds a fresh action from
                ' the field's current parameter, so nothing is kept between steps in this class.
                Case "StartDrawRectangleAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StartDrawRectangleAction(CType(obj, ResizableEditorField).StartDrawRectangleActionParameter())
                                                   }
                    End If

                ' The middle step of the drag sequence, built from the field's
                ' DrawRectangleActionParameter on each call.
                Case "DrawRectangleAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New DrawRectangleAction(CType(obj, ResizableEditorField).DrawRectangleActionParameter())
                                                   }
                    End If

                Case "StopDrawRectangleAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StopDrawRectangleAction(CType(obj, ResizableEditorField).StopDrawRectangleActionParameter())
                                                   }
                    End If

                ' Ellipse drawing follows the same Start, Draw, Stop sequence as the rectangle,
                ' with the ellipse action types and the field's ellipse parameters.
                Case "StartDrawEllipseAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StartDrawEllipseAction(CType(obj, ResizableEditorField).StartDrawEllipseActionParameter())
                                                   }
                    End If

                Case "DrawEllipseAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New DrawEllipseAction(CType(obj, ResizableEditorField).DrawEllipseActionParameter())
                                                   }
                    End If

                Case "StopDrawEllipseAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StopDrawEllipseAction(CType(obj, ResizableEditorField).StopDrawEllipseActionParameter())
                                                   }
                    End If

#Region "Circle"

                ' A circle is drawn with the ellipse actions. Only this start step uses a
                ' circle-specific parameter, StartDrawCircleActionParameter.
                Case "StartDrawCircleAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StartDrawEllipseAction(CType(obj, ResizableEditorField).StartDrawCircleActionParameter())
                                                   }
                    End If

                ' Builds exactly the same action as DrawEllipseAction above, so during the drag a
                ' circle and an ellipse differ only in what their start step set up.
                Case "DrawCircleAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New DrawEllipseAction(CType(obj, ResizableEditorField).DrawEllipseActionParameter())
                                                   }
                    End If

                ' Same as StopDrawEllipseAction: the ellipse stop action built from the ellipse
                ' stop parameter.
                Case "StopDrawCircleAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StopDrawEllipseAction(CType(obj, ResizableEditorField).StopDrawEllipseActionParameter())
                                                   }
                    End If

#End Region

#Region "Square"

                ' A square reuses the rectangle actions. Only the start step takes a
                ' square-specific parameter, StartDrawSquareActionParameter.
                Case "StartDrawSquareAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StartDrawRectangleAction(CType(obj, ResizableEditorField).StartDrawSquareActionParameter())
                                                   }
                    End If

                ' Identical to the DrawRectangleAction branch; the square and the rectangle differ
                ' only in their start parameter.
                Case "DrawSquareAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New DrawRectangleAction(CType(obj, ResizableEditorField).DrawRectangleActionParameter())
                                                   }
                    End If

                ' Identical to the StopDrawRectangleAction branch.
                Case "StopDrawSquareAction"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StopDrawRectangleAction(CType(obj, ResizableEditorField).StopDrawRectangleActionParameter())
                                                   }
                    End If

#End Region

#Region "Line"

                ' The line commands carry a Name suffix, unlike the rectangle and ellipse ones, so
                ' their bindings must send these exact strings.
                Case "StartDrawLineActionName"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StartDrawLineAction(CType(obj, ResizableEditorField).StartDrawLineActionParameter())
                                                   }
                    End If

                Case "DrawLineActionName"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New DrawLineAction(CType(obj, ResizableEditorField).DrawLineActionParameter())
                                                   }
                    End If

                Case "StopDrawLineActionName"
                    If (TypeOf obj Is ResizableEditorField) Then
                        actionsToRun = New IAction() {
                                                    New StopDrawLineAction(CType(obj, ResizableEditorField).StopDrawLineActionParameter())
                                                   }
                    End If

#End Region

                ' Undo and redo accept a MainWindow, an EditorWindow or a CombineWindow. Each builds its
                ' state parameter from the window it was given. Any other base object makes the
                ' command do nothing.
                Case "RedoAction"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New RedoAction(CType(obj, MainWindow).ExecuteActionStateParameter())
                                        }
                    ElseIf (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                                   New RedoAction(CType(obj, EditorWindow).ExecuteActionStateParameter())
                                        }
                    ElseIf (TypeOf obj Is CombineWindow) Then
                        actionsToRun = New IAction() {
                                                   New RedoAction(CType(obj, CombineWindow).ExecuteActionStateParameter())
                                        }
                    End If

                Case "UndoAction"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New Core.UndoAction(CType(obj, MainWindow).ExecuteActionStateParameter())
                                        }
                    ElseIf (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                                   New Core.UndoAction(CType(obj, EditorWindow).ExecuteActionStateParameter())
                                        }
                    ElseIf (TypeOf obj Is CombineWindow) Then
                        actionsToRun = New IAction() {
                                                   New Core.UndoAction(CType(obj, CombineWindow).ExecuteActionStateParameter())
                                        }
                    End If

                ' Shape selection pattern: first set the shape tool through
                ' ChangeShapeParametersAction, then show the shape panel. Both actions sit in one
                ' array and run in that order.
                Case "SelectEllipseShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectEllipseShapeActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectCircleShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectCircleShapeActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectRectangleShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectRectangleShapeActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectSquareShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectSquareShapeActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectLineShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectLineShapeActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                ' Gets its tool parameter from MainWindow.SelectPolygonShapeActionName, which is
                ' called here as a method returning the parameter.
                Case "SelectPolygonShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectPolygonShapeActionName()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectArrowShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectArrowToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectCheckMarkArrowShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectCheckMarkToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectRoundedSquareArrowShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectRoundedSquareToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                ' Unlike the other shape branches, this one fills no actions. It opens a modal
                ' dialog, and the star tool is selected later by chooseStarWindow_Close.
                Case "SelectStarSidesActionName"
                    If (TypeOf obj Is MainWindow) Then
                        ' A new dialog is made on every call, so the Closed handler attached next
                        ' is added once per dialog and cannot pile up.
                        Dim chooseStarWindow As ChooseStarSetings = New ChooseStarSetings()
                        AddHandler chooseStarWindow.Closed, AddressOf chooseStarWindow_Close
                        ' Left and Top are screen coordinates, so the dialog's corner lands half
                        ' the main window's size away from the screen origin, not from the window.
                        ' Example: a 1200 by 800 window puts the corner at 600, 400 wherever the
                        ' window sits.
                        chooseStarWindow.Left = CType(obj, MainWindow).ActualWidth / 2
                        chooseStarWindow.Top = CType(obj, MainWindow).ActualHeight / 2
                        ' Blocks until the dialog closes. The Closed handler runs during this
                        ' call, so any star selection it triggers finishes before Execute
                        ' continues.
                        chooseStarWindow.ShowDialog()
                    End If


                ' The fill-gradient tool shows the gradient-creation panel rather than the shared
                ' shape panel.
                Case "SelectFillGradientActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectGradientFillToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddCreateGradientIntoAdditionalPanelActionParameter())
                                        }
                    End If

                ' Reached from a binding or from the star dialog's close handler; in the second
                ' case the base object is the shared MainWindow property.
                Case "SelectStarShapeActionName"
                    If (TypeOf obj Is MainWindow) Then

                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectStarToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectNoSignShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectNoSignToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectRegistrationTargetShapeActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectRegistrationTargetToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectThumbTaskActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectThumbTaskToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                ' Only the point tip also accepts an EditorWindow. The other tip commands act only for a
                ' MainWindow.
                Case "SelectPointTip"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangePenParametersAction(CType(obj, MainWindow).SelectPointTipActionParameter())
                                        }
                    ElseIf (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangePenParametersAction(CType(obj, EditorWindow).SelectPointTipActionParameter())
                                        }
                    End If

                ' The vertical, horizontal and bevel tips each change only pen parameters and show
                ' no panel.
                Case "SelectVerticalTip"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangePenParametersAction(CType(obj, MainWindow).SelectVerticalTipActionParameter())
                                        }
                    End If

                Case "SelectHorizontalTip"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangePenParametersAction(CType(obj, MainWindow).SelectHorizontalTipActionParameter())
                                        }
                    End If

                Case "SelectBevelToLeftTip"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangePenParametersAction(CType(obj, MainWindow).SelectBevelToLeftTipActionParameter())
                                        }
                    End If

                Case "SelectBevelToRightTip"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangePenParametersAction(CType(obj, MainWindow).SelectBevelToRightTipActionParameter())
                                        }
                    End If

                ' Passes the main window's outline-width parameter to
                ' ChangeOutlineWidthParametersAction; no tool or panel change happens here.
                Case "ValueChangedOutlineWidthActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeOutlineWidthParametersAction(CType(obj, MainWindow).ValueChangedOutlineWidthActionParameter())
                                        }
                    End If

                Case "SelectPenActionName"
                    If (TypeOf obj Is MainWindow) Then
                        ' The tool is changed before the panel's getter writes its widths, so that
                        ' change has dropped any selection first.
                        Call New ChangeShapeParametersAction(CType(obj, MainWindow).SelectPenToolActionParameter()).ExecuteAction()
                        actionsToRun = New IAction() {
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddPenPanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                Case "SelectBrushActionName"
                    If (TypeOf obj Is MainWindow) Then
                        ' The tool is changed before the panel's getter writes its widths, so that
                        ' change has dropped any selection first.
                        Call New ChangeShapeParametersAction(CType(obj, MainWindow).SelectBrushToolActionParameter()).ExecuteAction()
                        actionsToRun = New IAction() {
                                                    New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddBrushPanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

                ' The eraser only changes the tool; no panel is added, so whatever panel is
                ' showing stays.
                Case "SelectEraserActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectEraserToolActionParameter())
                                        }
                    End If

                Case "SelectFillActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectFillToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddShapePanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

#Region "Text Action"

                ' The image tool, too, changes only the tool and adds no panel.
                Case "SelectImageActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectImageToolActionParameter())
                                        }
                    End If

                ' Text selection records the issuing main window in CurrentInstance, then sets the
                ' text tool and shows the text panel, in that order.
                Case "SelectTextActionName"
                    If (TypeOf obj Is MainWindow) Then
                        ' Stored before the actions run, so CurrentInstance already holds this
                        ' window while they execute.
                        CurrentInstance = CType(obj, MainWindow)
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectTextToolActionParameter()),
                                                   New AddUserControlIntoPanelAction(CType(obj, MainWindow).AddTextPanelIntoAdditionalPanelActionParameter())
                                        }
                    End If

#End Region

                ' Sets the none tool through ChangeShapeParametersAction and shows no panel.
                Case "SelectNoneActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                                   New ChangeShapeParametersAction(CType(obj, MainWindow).SelectNoneToolActionParameter())
                                        }
                    End If


#Region "ModelSettingsViewActions"

                ' Refreshes preview images for every linked model window, then runs the preview
                ' action. All snapshots are taken before that action is built and run.
                Case "PreviewModelSettingsViewAction"
                    If (TypeOf obj Is ModelSettingPanel) Then
                        ' WindowLink is cast both to EditorWindowBase and to EditorWindow, so every linked
                        ' window must be both.
                        For Each model In CType(obj, ModelSettingPanel).ModelInfoList
                            ' Models with no linked window are skipped entirely: no watermark, no
                            ' focus change and no new preview image.
                            If model.WindowLink IsNot Nothing Then
                                ' The watermark is added when the current user's RegisterVersion
                                ' is False, before the snapshot below is taken.
                                If Not CType(obj, ModelSettingPanel).CurrentUser.RegisterVersion Then
                                    CType(model.WindowLink, EditorWindowBase).AddWaterMark()
                                End If
                                ' WindowLink is passed where an EditorWindow is expected. Focus
                                ' moves to each linked window in list order, whether or not that
                                ' window has a selected layer.
                                ChangeActivewindow(model.WindowLink)
                                ' The snapshot step runs only when the window has a selected
                                ' layer. A window without one keeps its earlier
                                ' Preview3DImageSource.
                                If CType(model.WindowLink, EditorWindowBase).LayersVM.SelectedLayer IsNot Nothing Then
                                    If model.WindowLink IsNot Nothing Then
                                        ' Clears the selection and then forces a layout pass, so
                                        ' the view is rendered without selection marks when it is
                                        ' captured next.
                                        CType(model.WindowLink, EditorWindow).UnselectAll()
                                        CType(model.WindowLink, EditorWindow).UpdateLayout()
                                    End If


                                    ' Turns the window's View into a PNG image source and stores
                                    ' it on the model, replacing any earlier preview.
                                    model.Preview3DImageSource = Helper.ToPngImageSource(CType(model.WindowLink, EditorWindowBase).View)

                                End If

                            End If
                        Next model
                        ' The preview action is built from the panel's parameter after the loop,
                        ' so it runs once per command, not once per model.
                        actionsToRun = New IAction() {
                                           New PreviewModelSettingsViewAction(CType(obj, ModelSettingPanel).PreviewModelSettingActionParameter())
                                        }
                    End If

                ' Runs the canvas-finishing action for the editor window that raised the command;
                ' other base objects do nothing.
                Case "FinishDravingCanvasAction"
                    If (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                                           New FinishDravingCanvasAction(CType(obj, EditorWindow).FinishDravingCanvasActionParameter())
                                        }
                    End If

#End Region

                ' Copy, paste and cut each accept a MainWindow, EditorWindow or CombineWindow, and
                ' take the EditorWindowParameter of whichever window raised them.
                Case "CopyAction"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                       New CopyAction(CType(obj, MainWindow).EditorWindowParameter)
                       }
                    ElseIf (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                       New CopyAction(CType(obj, EditorWindow).EditorWindowParameter)
                       }
                    ElseIf (TypeOf obj Is CombineWindow) Then
                        actionsToRun = New IAction() {
                       New CopyAction(CType(obj, CombineWindow).EditorWindowParameter)
                       }
                    End If

                Case "PasteAction"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                       New PasteAction(CType(obj, MainWindow).EditorWindowParameter)
                       }
                    ElseIf (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                               New PasteAction(CType(obj, EditorWindow).EditorWindowParameter)
                       }
                    ElseIf (TypeOf obj Is CombineWindow) Then
                        actionsToRun = New IAction() {
                               New PasteAction(CType(obj, CombineWindow).EditorWindowParameter)
                       }
                    End If

                Case "CutActionName"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                        New CutAction(CType(obj, MainWindow).EditorWindowParameter)
                        }
                    ElseIf (TypeOf obj Is EditorWindow) Then
                        actionsToRun = New IAction() {
                       New CutAction(CType(obj, EditorWindow).EditorWindowParameter)
                       }
                    ElseIf (TypeOf obj Is CombineWindow) Then
                        actionsToRun = New IAction() {
                       New CutAction(CType(obj, CombineWindow).EditorWindowParameter)
                       }
                    End If

                ' The three zoom commands share ZoomAction and differ only in the transform
                ' parameter taken from the main window: in, out or reset.
                Case "ZoomIn"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                            New ZoomAction(CType(obj, MainWindow).ZoomInTransformEditorWindowParameter)
                       }
                    End If

                Case "ZoomOut"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                        New ZoomAction(CType(obj, MainWindow).ZoomOutTransformEditorWindowParameter)
                       }
                    End If

                Case "ZoomNone"
                    If (TypeOf obj Is MainWindow) Then
                        actionsToRun = New IAction() {
                                        New ZoomAction(CType(obj, MainWindow).ZoomResetTransformEditorWindowParameter)
                       }
                    End If

            End Select

            ' Nothing here stops at the first failure: an exception from one action propagates out
            ' of Execute, and the actions after it in the array do not run.
            If actionsToRun IsNot Nothing Then
                For Each actionItem In actionsToRun
                    actionItem.ExecuteAction()
                    actionItem = Nothing
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the star dialog's Closed event. A dialog closed without a True result changes
    ''' nothing.
    ''' </summary>
    Public Sub chooseStarWindow_Close(sender As Object, e As EventArgs)
        ' DialogResult is a nullable Boolean, so a dialog closed without a result gives Nothing
        ' here, which If treats as not True.
        If TryCast(sender, ChooseStarSetings).DialogResult = True Then
            ' Stores the number chosen in the dialog in Sides before reselecting the star tool.
            Sides = TryCast(sender, ChooseStarSetings).SelectedNumber
            ' Reruns Execute with the shared MainWindow property as base object. If that property
            ' was never set, the star branch's type test fails and no tool change happens.
            Execute(New CommandParameterObject("SelectStarShapeActionName", MainWindow))
        End If
    End Sub
    ''' <summary>
    ''' Returning the instance itself lets XAML use the markup extension wherever an ICommand is
    ''' expected.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return Me
    End Function
End Class
