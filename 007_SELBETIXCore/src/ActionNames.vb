' Holds string constants that serve as action keys, grouped into nested classes: tool settings
' with tool and shape selection, per-shape drawing phases, editing and zoom, panel insertion, and
' top-level window, clipboard, undo and redo keys. The class is partial, so the ImageFilters group
' declared elsewhere merges into this same type. Because these are Const, each value is copied
' into every assembly that references it when that assembly compiles, so a changed value reaches
' dependents only after they are rebuilt. Most values echo their constant names, but suffixes
' differ between groups, so callers should refer to the constant rather than retype the text.
Partial Public Class ActionNames
    ''' <summary>
    ''' The nesting means references read as ActionNames.ToolSettings.Tools.Shapes followed by the
    ''' constant, and each level adds a qualifier that the caller must write out or import.
    ''' </summary>
    Public Class ToolSettings
        ''' <summary>
        ''' The value keeps the ActionName suffix and matches the constant name exactly.
        ''' </summary>
        Public Const InsertTextActionName As String = "InsertTextActionName"

        ''' <summary>
        ''' The tip keys below have no explicit type clause, and each value equals its own name,
        ''' with no Action suffix.
        ''' </summary>
        Public Const SelectPointTip = "SelectPointTip"
        Public Const SelectBevelToRightTip = "SelectBevelToRightTip"
        Public Const SelectBevelToLeftTip = "SelectBevelToLeftTip"
        Public Const SelectVerticalTip = "SelectVerticalTip"
        Public Const SelectHorizontalTip = "SelectHorizontalTip"

        ''' <summary>
        ''' Brighten and darken keys, again with values identical to the names.
        ''' </summary>
        Public Const SelectBrighten = "SelectBrighten"
        Public Const SelectDarken = "SelectDarken"

        ''' <summary>
        ''' One key per added colour channel; the three differ only in the channel word.
        ''' </summary>
        Public Const SelectAddRed = "SelectAddRed"
        Public Const SelectAddGreen = "SelectAddGreen"
        Public Const SelectAddBlue = "SelectAddBlue"

        ''' <summary>
        ''' These three setting-change keys carry the full ActionName suffix in their values.
        ''' </summary>
        Public Const ValueChangedOutlineWidthActionName As String = "ValueChangedOutlineWidthActionName"
        Public Const ChangedBackgroundColorActionName As String = "ChangedBackgroundColorActionName"
        Public Const ChangedForegroundColorActionName As String = "ChangedForegroundColorActionName"

        ''' <summary>
        ''' Tool selection keys; every value here equals its constant name.
        ''' </summary>
        Public Class Tools
            Public Const SelectNoneActionName As String = "SelectNoneActionName"
            Public Const SelectPenActionName As String = "SelectPenActionName"
            Public Const SelectBrushActionName As String = "SelectBrushActionName"
            Public Const SelectEraserActionName As String = "SelectEraserActionName"
            Public Const SelectFillActionName As String = "SelectFillActionName"
            Public Const SelectTextActionName As String = "SelectTextActionName"
            Public Const SelectImageActionName As String = "SelectImageActionName"
            Public Const SelectFillGradientActionName As String = "SelectFillGradientActionName"

            ''' <summary>
            ''' Shape selection keys; most values equal the constant name, so a lookup keyed on
            ''' these strings must use the constants themselves.
            ''' </summary>
            Public Class Shapes
                Public Const SelectEllipseShapeActionName As String = "SelectEllipseShapeActionName"
                Public Const SelectCircleShapeActionName As String = "SelectCircleShapeActionName"
                Public Const SelectRectangleShapeActionName As String = "SelectRectangleShapeActionName"
                Public Const SelectSquareShapeActionName As String = "SelectSquareShapeActionName"
                Public Const SelectLineShapeActionName As String = "SelectLineShapeActionName"
                Public Const SelectPolygonShapeActionName As String = "SelectPolygonShapeActionName"
                Public Const SelectArrowShapeActionName As String = "SelectArrowShapeActionName"
                Public Const SelectCheckMarkShapeActionName As String = "SelectCheckMarkArrowShapeActionName"
                Public Const SelectRoundedSquareShapeActionName As String = "SelectRoundedSquareArrowShapeActionName"
                Public Const SelectStarShapeActionName As String = "SelectStarShapeActionName"
                Public Const SelectStarSidesActionName As String = "SelectStarSidesActionName"
                Public Const SelectNoSignShapeActionName As String = "SelectNoSignShapeActionName"
                Public Const SelectRegistrationTargetShapeActionName As String = "SelectRegistrationTargetShapeActionName"
                Public Const SelectThumbTaskActionName As String = "SelectThumbTaskActionName"
            End Class
        End Class
    End Class

    ''' <summary>
    ''' Each drawing group from here on holds a start, a draw and a stop key; in this group and in
    ''' the rectangle, ellipse, circle and square groups the values end in Action, not ActionName.
    ''' </summary>
    Public Class ShapeDraw
        Public Const StartDrawShapeActionName As String = "StartDrawShapeAction"
        Public Const DrawShapeActionName As String = "DrawShapeAction"
        Public Const StopDrawShapeActionName As String = "StopDrawShapeAction"
    End Class

    Public Class RectangleDraw
        Public Const StartDrawRectangleActionName As String = "StartDrawRectangleAction"
        Public Const DrawRectangleActionName As String = "DrawRectangleAction"
        Public Const StopDrawRectangleActionName As String = "StopDrawRectangleAction"
    End Class

    Public Class EllipseDraw
        Public Const StartDrawEllipseActionName As String = "StartDrawEllipseAction"
        Public Const DrawEllipseActionName As String = "DrawEllipseAction"
        Public Const StopDrawEllipseActionName As String = "StopDrawEllipseAction"
    End Class

    Public Class CircleDraw
        Public Const StartDrawCircleActionName As String = "StartDrawCircleAction"
        Public Const DrawCircleActionName As String = "DrawCircleAction"
        Public Const StopDrawCircleActionName As String = "StopDrawCircleAction"
    End Class

    Public Class SquareDraw
        Public Const StartDrawSquareActionName As String = "StartDrawSquareAction"
        Public Const DrawSquareActionName As String = "DrawSquareAction"
        Public Const StopDrawSquareActionName As String = "StopDrawSquareAction"
    End Class

    Public Class LineDraw
        ''' <summary>
        ''' Line keys keep the ActionName suffix in their values, unlike the shape, rectangle,
        ''' ellipse, circle and square groups above.
        ''' </summary>
        Public Const StartDrawLineActionName As String = "StartDrawLineActionName"
        Public Const DrawLineActionName As String = "DrawLineActionName"
        Public Const StopDrawLineActionName As String = "StopDrawLineActionName"
    End Class

    Public Class ArrowDraw
        ''' <summary>
        ''' The arrow start and stop values use the ActionName suffix, like the line group.
        ''' </summary>
        Public Const StartDrawArrowActionName As String = "StartDrawArrowActionName"
        Public Const DrawArrowActionName As String = "DrawLineActionName"
        Public Const StopDrawArrowActionName As String = "StopDrawArrowActionName"
    End Class

    ''' <summary>
    ''' Edit holds the background merge key and a nested Zoom group.
    ''' </summary>
    Public Class Edit

        Public Const MergeBackgroundActionName As String = "MergeBackgroundActionName"

        Public Class Zoom
            ''' <summary>
            ''' Zoom values are bare words with no Action suffix, e.g. ZoomIn for ZoomInActionName.
            ''' </summary>
            Public Const ZoomInActionName As String = "ZoomIn"
            Public Const ZoomOutActionName As String = "ZoomOut"
            Public Const ZoomNoneActionName As String = "ZoomNone"
            Public Const ZoomActionName As String = "Zoom"
        End Class
    End Class

    ''' <summary>
    ''' Panel insertion keys without an explicit type clause; the first twelve values end in Action,
    ''' while the pen and brush values end in ActionName.
    ''' </summary>
    Public Class AddUserControlIntoPanelActionNames

        Public Const AddResizePanelIntoAdditionalPanelActionName = "AddResizePanelIntoAdditionalPanelAction"
        Public Const AddFiltersPanelIntoAdditionalPanelActionName = "AddFiltersPanelIntoAdditionalPanelAction"
        Public Const AddTextPanelIntoAdditionalPanelActionName = "AddTextPanelIntoAdditionalPanelAction"
        Public Const AddFloorPanelIntoAdditionalPanelActionName = "AddFloorPanelIntoAdditionalPanelAction"
        Public Const AddScalingPanelIntoAdditionalPanelActionName = "AddScalingPanelIntoAdditionalPanelAction"
        Public Const AddLightingPanelIntoAdditionalPanelActionName = "AddLightingPanelIntoAdditionalPanelAction"
        Public Const AddCameraPositionPanelIntoAdditionalPanelActionName = "AddCameraPositionPanelIntoAdditionalPanelAction"
        Public Const AddRotationPanelIntoAdditionalPanelActionName = "AddRotationPanelIntoAdditionalPanelAction"
        Public Const AddModelActionsPanelIntoAdditionalPanelActionName = "AddModelActionsPanelIntoAdditionalPanelAction"
        Public Const AddShadowsPanelIntoAdditionalPanelActionName = "AddShadowsPanelIntoAdditionalPanelAction"
        Public Const AddOptimazeCreatePicturePanelIntoAdditionalPanelActionName = "AddOptimazeCreatePicturePanelIntoAdditionalPanelAction"
        Public Const AddModelTypeTwoSideIntoAdditionalPanelActionName = "AddModelTypeTwoSideIntoAdditionalPanelAction"
        Public Const AddPenPanelIntoAdditionalPanelActionName = "AddPenPanelIntoAdditionalPanelActionName"
        Public Const AddBrushPanelIntoAdditionalPanelActionName = "AddBrushPanelIntoAdditionalPanelActionName"
    End Class



    ''' <summary>
    ''' Clipboard keys: the copy and paste values end in Action, while the cut value ends in
    ''' ActionName.
    ''' </summary>
    Public Const CopyActionName As String = "CopyAction"
    Public Const PasteActionName As String = "PasteAction"
    Public Const CutActionName As String = "CutActionName"


    ''' <summary>
    ''' Unlike its neighbours, this constant name has no ActionName suffix, and its value is the
    ''' name itself.
    ''' </summary>
    Public Const StackAddAction As String = "StackAddAction"

    'ДЕЙСТВИЕ ДОБАВЛЕНИЕ СЛОЯ
    Public Const NewLayerActionName As String = "NewLayerAction"

    'ДЕЙСТВИЕ ДОБАВЛЕНИЕ ОКНА РЕДАКТИРОВАНИЯ
    Public Const NewEditorWindowActionName As String = "NewEditorWindowAction"
    'ДЕЙСТВИЕ ДОБАВЛЕНИЙ КОНТРОЛА В ПАНЕЛЬ
    Public Const AddUserControlIntoPanelActionName As String = "AddUserControlIntoPanelAction"


    'ДЕЙСТВИЕ С ФОКУСОМ ОКНА РЕДАКТИРОВАНИЯ
    Public Const ChangeWindowFocusActionName As String = "ChangeWindowFocusAction"

    'ДЕЙСТВИЕ ЗАКРЫТЬ ОКНО РЕДАКТИРОВАНИЯ
    Public Const CloseEditorWindowActionName As String = "CloseEditorWindowAction"


    ''' <summary>
    ''' One key is named for both maximizing and restoring the editor window; separate minimize and
    ''' restore keys follow.
    ''' </summary>
    Public Const MaximizeRestoreEditorWindowActionName As String = "MaximizeRestoreEditorWindowAction"
    'ДЕЙСТВИЕ СВЕРНУТЬ ОКНО РЕДАКТИРОВАНИЯ
    Public Const MinimizeEditorWindowActionName As String = "MinimizeEditorWindowAction"

    'ДЕЙСТВИЕ ВОССТАНОВИТЬ ОКНО РЕДАКТИРОВАНИЯ
    Public Const RestoreEditorWindowActionName As String = "RestoreEditorWindowAction"

    'ПОВТОРИТЬ
    Public Const RedoActionName As String = "RedoAction"

    'ОТМЕНИТЬ
    Public Const UndoActionName As String = "UndoAction"

    ''' <summary>
    ''' Parameter-change keys; the pen constant in this run drops ActionName from its name, while
    ''' its value still ends in Action like the others.
    ''' </summary>
    Public Const ChangeShapeParametersActionName As String = "ChangeShapeParametersAction"

    Public Const ChangeOutlineWidthParametersActionName As String = "ChangeOutlineWidthParametersAction"

    Public Const ChangePenParameters As String = "ChangePenParametersAction"

    Public Const ChangeActiveButtonInButtonListActionName As String = "ChangeActiveButtonInButtonListAction"

    ''' <summary>
    ''' Three model settings view keys, for plain, update and preview, each value ending in Action.
    ''' </summary>
    Public Const ModelSettingsViewActionName As String = "ModelSettingsViewAction"
    Public Const UpdateModelSettingsViewActionName As String = "UpdateModelSettingsViewAction"
    Public Const PreviewModelSettingsViewActionName As String = "PreviewModelSettingsViewAction"

    ''' <summary>
    ''' The value keeps the ActionName suffix, unlike the neighbouring keys whose values end in
    ''' Action.
    ''' </summary>
    Public Const SetTextIntoEditorWindowActionName As String = "SetTextIntoEditorWindowActionName"


    ''' <summary>
    ''' The constant name carries no ActionName suffix, and the value repeats the name unchanged.
    ''' </summary>
    Public Const FinishDravingCanvasAction As String = "FinishDravingCanvasAction"

End Class
