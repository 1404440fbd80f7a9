' Fades 3D models by rewriting their materials. The Add methods walk a Model3DGroup tree
' recursively and pass each GeometryModel3D leaf to a Set method. SetOpacity changes the opacity
' of the existing diffuse brush. SetOpacityMask and SetHorizontalOpacity instead bake the old
' brush, a cutoff mask and a tint into a bitmap that becomes the new material. Every Set method
' reads only the first child of a MaterialGroup and expects a DiffuseMaterial, so repeated calls
' work on the already processed result.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Media.Media3D
Public Class ReflectionEffect
	''' <summary>
	''' When True, the baked image is also put on the back faces; otherwise they get an empty
	''' DiffuseMaterial. Only the two mask methods read it, not SetOpacity.
	''' </summary>
	Property WithBackMaterial As Boolean = False
	''' <summary>
	''' Read only by SetOpacityMask to decide whether its coloured tint is drawn;
	''' SetHorizontalOpacity always draws its tint.
	''' </summary>
	Property WithGradient As Boolean = True
	''' <summary>
	''' add opacity for Model3D
	''' </summary>
	Public Sub AddOpacityMask(model As Model3D, opacity As Double, color As Color)

		' Both casts are tried, so a node that is neither a group nor a geometry is skipped
		' without error.
		Dim geoModelGroup As Model3DGroup = TryCast(model, Model3DGroup)
		Dim geoModel As GeometryModel3D = TryCast(model, GeometryModel3D)

		If geoModelGroup IsNot Nothing Then
			For Each GeoModelChild As Model3D In geoModelGroup.Children
				AddOpacityMask(GeoModelChild, opacity, color)
			Next
		End If

		If geoModel IsNot Nothing Then
			' Zero bypasses the mask and makes the leaf's brush fully transparent through
			' SetOpacity, which also puts that material on the back faces.
			If opacity = 0 Then
				SetOpacity(geoModel, 0)
			Else
				SetOpacityMask(geoModel, opacity, color)
			End If
		End If
	End Sub
	Public Sub SetOpacityMask(geoModel As GeometryModel3D, opacity As Double, color As Color)
		Dim currentMaterial As Object = Nothing
		' check the current GeometryModel3D material type
		If TypeOf geoModel.Material Is MaterialGroup Then
			' Only the first child is kept, and the rest of the group is lost when Material is
			' reassigned below; an empty group makes Children(0) throw.
			currentMaterial = TryCast(geoModel.Material, MaterialGroup).Children(0)
		Else
			currentMaterial = geoModel.Material
		End If

		' the geoModel.Material type should be this below one
		' change its opacity
		If currentMaterial IsNot Nothing Then
			' use RenderTargetBitmap to draw the result then use it as brush material for geoModel
			Dim myRtb As RenderTargetBitmap
			Dim dc As DrawingContext
			Dim visual As New DrawingVisual()
			dc = visual.RenderOpen()
			Dim grad As New LinearGradientBrush()
			Dim grad_point As New LinearGradientBrush()
			' use opacity to compute the gradient then draw the new brush with RenderTargetBitmap

			grad.StartPoint = New Point(0, 0)
			grad.EndPoint = New Point(0, 1)
			grad_point.StartPoint = New Point(0, 0)
			grad_point.EndPoint = New Point(0, 1)

			' The sign picks the direction: positive keeps the visible band at the bottom (y = 1),
			' negative flips both gradients so it sits at the top, and the magnitude is used from
			' then on.
			If opacity < 0 Then
				grad.StartPoint = New Point(0, 1)
				grad.EndPoint = New Point(0, 0)
				grad_point.StartPoint = New Point(0, 1)
				grad_point.EndPoint = New Point(0, 0)
				opacity = -1 * opacity
			End If
			' From here opacity is the cut position. Example: 0.3 becomes 0.7, so the mask is
			' transparent from 0 to 0.7, reaches opaque black at 0.72, and only the last 30
			' percent of the height stays visible.
			opacity = 1 - opacity
			Dim GS01 As New GradientStop()
			GS01.Color = Colors.Transparent
			GS01.Offset = 0
			Dim GS02 As New GradientStop()
			GS02.Color = Colors.Transparent
			GS02.Offset = opacity
			Dim GS03 As New GradientStop()
			GS03.Color = System.Windows.Media.Color.FromArgb(255, 0, 0, 0)
			GS03.Offset = opacity + 0.02
			Dim GS04 As New GradientStop()
			GS04.Color = Colors.Black
			GS04.Offset = 1
			grad.GradientStops.Add(GS01)
			grad.GradientStops.Add(GS04)
			grad.GradientStops.Add(GS02)
			grad.GradientStops.Add(GS03)

			Dim GS_point01 As New GradientStop()
			GS_point01.Color = color
			GS_point01.Offset = 0

			Dim GS_point02 As New GradientStop()
			GS_point02.Color = color
			' The tint is solid until 0.05 past the cut, then fades to transparent at the far
			' edge; with 0.3 it is solid from 0.72 to 0.75 inside the visible band and fades over
			' the rest.
			GS_point02.Offset = opacity + 0.05
			Dim GS_point03 As New GradientStop()
			GS_point03.Color = Colors.Transparent
			GS_point03.Offset = 1
			grad_point.GradientStops.Add(GS_point01)
			grad_point.GradientStops.Add(GS_point03)
			grad_point.GradientStops.Add(GS_point02)

			' Disposing the context closes it, which commits the drawing to the visual before it
			' is rendered below.
			Using dc

				dc.PushOpacityMask(grad)
				' The material must be a DiffuseMaterial, otherwise TryCast returns Nothing and
				' reading Brush throws. Both rectangles cover the same 100 by 100 unit area that
				' the bitmap captures.
				dc.DrawRectangle(TryCast(currentMaterial, DiffuseMaterial).Brush, Nothing, New Rect(New Point(0, 0), New Point(100, 100)))
				If WithGradient Then
					dc.DrawRectangle(grad_point, Nothing, New Rect(New Point(0, 0), New Point(100, 100)))
				End If
				' Pop closes the mask scope opened by PushOpacityMask, so the tint rectangle is
				' clipped by the same mask.
				dc.Pop()

			End Using
			' At 6.25 times 96 DPI (600 DPI), 625 pixels map exactly onto the 100-unit rectangle
			' (100 × 600 / 96 = 625), giving a sharper texture than plain 96 DPI would.
			Dim dpiScale As Double = 6.25
			myRtb = New RenderTargetBitmap(CInt(dpiScale * 100), CInt(dpiScale * 100), dpiScale * 96, dpiScale * 96, PixelFormats.Default)
			myRtb.Render(visual)
			' use the new brush material to generate a new geoModel material
			geoModel.Material = New DiffuseMaterial(New ImageBrush(myRtb))
			If WithBackMaterial Then
				geoModel.BackMaterial = New DiffuseMaterial(New ImageBrush(myRtb))
			Else
				geoModel.BackMaterial = New DiffuseMaterial()
			End If
		End If
	End Sub
	Public Sub AddHorizontalOpacityMask(model As Model3D, opacity As Double)
		Dim geoModelGroup As Model3DGroup = TryCast(model, Model3DGroup)
		Dim geoModel As GeometryModel3D = TryCast(model, GeometryModel3D)

		If geoModelGroup IsNot Nothing Then
			For Each GeoModelChild As Model3D In geoModelGroup.Children
				AddHorizontalOpacityMask(GeoModelChild, opacity)
			Next
		End If

		If geoModel IsNot Nothing Then
			If opacity = 0 Then
				SetOpacity(geoModel, 0)
			Else
				SetHorizontalOpacity(geoModel, opacity)
			End If
		End If
	End Sub
	''' <summary>
	''' Same bake as SetOpacityMask, with the same first-child and DiffuseMaterial rules, but along
	''' the X axis. Positive opacity runs the gradients from right (1,0) to left, so the left part
	''' stays visible; negative flips this and keeps the right part. The light gray tint is always
	''' drawn regardless of WithGradient.
	''' </summary>
	Public Sub SetHorizontalOpacity(geoModel As GeometryModel3D, opacity As Double)
		Dim currentMaterial As Object = Nothing
		' check the current GeometryModel3D material type
		If TypeOf geoModel.Material Is MaterialGroup Then
			currentMaterial = TryCast(geoModel.Material, MaterialGroup).Children(0)
		Else
			currentMaterial = geoModel.Material
		End If

		' the geoModel.Material type should be this below one
		' change its opacity
		If currentMaterial IsNot Nothing Then
			' use RenderTargetBitmap to draw the result then use it as brush material for geoModel
			Dim myRtb As RenderTargetBitmap
			Dim dc As DrawingContext
			Dim visual As New DrawingVisual()
			dc = visual.RenderOpen()
			Dim grad As New LinearGradientBrush()
			Dim grad_point As New LinearGradientBrush()
			' use opacity to compute the gradient then draw the new brush with RenderTargetBitmap

			grad.StartPoint = New Point(1, 0)
			grad.EndPoint = New Point(0, 0)
			grad_point.StartPoint = New Point(1, 0)
			grad_point.EndPoint = New Point(0, 0)

			If opacity < 0 Then
				grad.StartPoint = New Point(0, 0)
				grad.EndPoint = New Point(1, 0)
				grad_point.StartPoint = New Point(0, 0)
				grad_point.EndPoint = New Point(1, 0)
				opacity = -1 * opacity
			End If
			' Example: 0.4 becomes 0.6, so the right 60 percent is cut away, the leftmost 40
			' percent stays, and the gray tint fades out toward the left edge.
			opacity = 1 - opacity
			Dim GS01 As New GradientStop()
			GS01.Color = Colors.Transparent
			GS01.Offset = 0
			Dim GS02 As New GradientStop()
			GS02.Color = Colors.Transparent
			GS02.Offset = opacity
			Dim GS03 As New GradientStop()
			GS03.Color = System.Windows.Media.Color.FromArgb(255, 0, 0, 0)
			GS03.Offset = opacity + 0.02
			Dim GS04 As New GradientStop()
			GS04.Color = Colors.Black
			GS04.Offset = 1
			grad.GradientStops.Add(GS01)
			grad.GradientStops.Add(GS04)
			grad.GradientStops.Add(GS02)
			grad.GradientStops.Add(GS03)

			Dim GS_point01 As New GradientStop()
			GS_point01.Color = Colors.LightGray
			GS_point01.Offset = 0
			Dim GS_point02 As New GradientStop()
			GS_point02.Color = Colors.LightGray
			GS_point02.Offset = opacity + 0.05
			Dim GS_point03 As New GradientStop()
			GS_point03.Color = Colors.Transparent
			GS_point03.Offset = 1
			grad_point.GradientStops.Add(GS_point01)
			grad_point.GradientStops.Add(GS_point03)
			grad_point.GradientStops.Add(GS_point02)


			Using dc

				dc.PushOpacityMask(grad)
				dc.DrawRectangle(TryCast(currentMaterial, DiffuseMaterial).Brush, Nothing, New Rect(New Point(0, 0), New Point(100, 100)))
				dc.DrawRectangle(grad_point, Nothing, New Rect(New Point(0, 0), New Point(100, 100)))
				dc.Pop()

			End Using
			Dim dpiScale As Double = 6.25
			myRtb = New RenderTargetBitmap(CInt(dpiScale * 100), CInt(dpiScale * 100), dpiScale * 96, dpiScale * 96, PixelFormats.Default)
			myRtb.Render(visual)
			' use the new brush material to generate a new geoModel material
			geoModel.Material = New DiffuseMaterial(New ImageBrush(myRtb))
			If WithBackMaterial Then
				geoModel.BackMaterial = New DiffuseMaterial(New ImageBrush(myRtb))
			Else
				geoModel.BackMaterial = New DiffuseMaterial()
			End If

		End If
	End Sub
	''' <summary>
	''' add opacity for Model3D
	''' </summary>
	Public Sub AddOpacity(model As Model3D, opacity As Double)
		Dim geoModelGroup As Model3DGroup = TryCast(model, Model3DGroup)
		Dim geoModel As GeometryModel3D = TryCast(model, GeometryModel3D)

		If geoModelGroup IsNot Nothing Then
			For Each GeoModelChild As Model3D In geoModelGroup.Children
				AddOpacity(GeoModelChild, opacity)
			Next
		End If

		' Unlike the mask walkers, zero needs no special case here because SetOpacity accepts any
		' value directly.
		If geoModel IsNot Nothing Then
			SetOpacity(geoModel, opacity)
		End If
	End Sub

	''' <summary>
	''' Works in place by setting Opacity on the existing brush object, so the change shows wherever
	''' that brush is used. The same material goes on both front and back faces regardless of
	''' WithBackMaterial, and a MaterialGroup is replaced by its first child.
	''' </summary>
	Public Sub SetOpacity(geoModel As GeometryModel3D, opacity As Double)
		Dim currentMaterial As Object = Nothing
		' check the current GeometryModel3D material type
		If TypeOf geoModel.Material Is MaterialGroup Then
			currentMaterial = TryCast(geoModel.Material, MaterialGroup).Children(0)
		Else
			currentMaterial = geoModel.Material
		End If

		' the geoModel.Material type should be this below one
		' change its opacity
		If currentMaterial IsNot Nothing Then
			' Same DiffuseMaterial requirement: any other material type leaves TryCast with
			' Nothing and this line throws.
			TryCast(currentMaterial, DiffuseMaterial).Brush.Opacity = opacity
			geoModel.Material = DirectCast(currentMaterial, Material)
			geoModel.BackMaterial = DirectCast(currentMaterial, Material)
		End If
	End Sub
End Class
