' Captures the drawing tool settings as an action state: tool, shape and pen type, colors, border,
' font, brush effect, pencil tip, gradient, a ribbon button and an image. Copy() passes Nothing to
' the overridable Copy(stateObj), which either builds a fresh instance or fills one that a derived
' class supplies, so every level writes into the same object.
Imports SELBETIX.Core.Actions.Interfaces
Imports SELBETIX.Core.ViewModels.ToolsModels
Imports System.Windows.Media


Namespace Actions.ActionStates
	<Serializable()> Public Class GlobalDrawingActionState
		Implements IActionState

		Property SelectedTool As DrawingGenerals.ToolTypes
		Property SelectedBrushEffect As DrawingGenerals.BrushEffects
		Property CreatedGradientModel As GradientModel
		Property SelectedPensilShapeTip As DrawingGenerals.PensilShapeTips
		Property PenType As DrawingGenerals.PenType
		Property SelectedBrushEffectType As DrawingGenerals.BrushEffectTypes
		Property ShapeType As DrawingGenerals.ShapeTypes
		Property BorderColor As System.Windows.Media.Color
		Property BorderThickness As Double
		Property BackgroundColor As System.Windows.Media.Color
		Property ForegroundColor As System.Windows.Media.Color
		Property BrushType As System.Windows.Media.Brush
		Property FontColor As System.Windows.Media.Color
		Property FontStyle As System.Drawing.FontStyle
		Property Font As System.Windows.Media.FontFamily
		Property FontSize As Single
		''' <summary>
		''' This is the only property deep-copied in Copy, through GlobExtensions.CloneElement; all
		''' the others are plainly assigned.
		''' </summary>
		Property UserButton() As VELDATIX.Ribbon.RibbonButton
		Property Image() As System.Windows.Media.ImageSource
		
		Public Function Copy() As IActionState Implements IActionState.Copy
			Return Copy(Nothing)
		End Function

		''' <summary>
		''' A non-null stateObj must be a GlobalDrawingActionState or a derived type, since every
		''' assignment casts it with CType, which throws InvalidCastException otherwise.
		''' </summary>
		Public Overridable Function Copy(ByVal stateObj As IActionState) As IActionState
			'For inner copying (using in derived classes) only
			If (stateObj Is Nothing) Then
				stateObj = New GlobalDrawingActionState
			End If

			CType(stateObj, GlobalDrawingActionState).SelectedTool = Me.SelectedTool
			CType(stateObj, GlobalDrawingActionState).ShapeType = Me.ShapeType
			CType(stateObj, GlobalDrawingActionState).PenType = Me.PenType

			CType(stateObj, GlobalDrawingActionState).BorderColor = Me.BorderColor
			CType(stateObj, GlobalDrawingActionState).BorderThickness = Me.BorderThickness
			CType(stateObj, GlobalDrawingActionState).BackgroundColor = Me.BackgroundColor
			CType(stateObj, GlobalDrawingActionState).ForegroundColor = Me.ForegroundColor
			' Brush is a class, so the copy shares the same brush object rather than getting a new
			' one.
			CType(stateObj, GlobalDrawingActionState).BrushType = Me.BrushType

			CType(stateObj, GlobalDrawingActionState).FontColor = Me.FontColor
			CType(stateObj, GlobalDrawingActionState).FontStyle = Me.FontStyle
			CType(stateObj, GlobalDrawingActionState).Font = Me.Font
			CType(stateObj, GlobalDrawingActionState).FontSize = Me.FontSize

			CType(stateObj, GlobalDrawingActionState).UserButton = GlobExtensions.CloneElement(Of VELDATIX.Ribbon.RibbonButton)(Me.UserButton)
			' Image is assigned, not cloned, so both states refer to one ImageSource.
			CType(stateObj, GlobalDrawingActionState).Image = Me.Image
			CType(stateObj, GlobalDrawingActionState).SelectedBrushEffect = Me.SelectedBrushEffect
			CType(stateObj, GlobalDrawingActionState).SelectedBrushEffectType = Me.SelectedBrushEffectType
			CType(stateObj, GlobalDrawingActionState).SelectedPensilShapeTip = Me.SelectedPensilShapeTip
			CType(stateObj, GlobalDrawingActionState).CreatedGradientModel = Me.CreatedGradientModel
			' Returns the filled object itself, so a derived caller keeps working with the
			' instance it passed in.
			Return CType(stateObj, GlobalDrawingActionState)
		End Function

	End Class
End Namespace
