''' Static class which draws a drop shadow.
Public NotInheritable Class DropShadow

	'The size of the shadow drawn on the Right and Bottom edges of the control
	Const miShadowSize As Integer = 5
	'The margin before the darkest part of the shadow starts.
	Const miShadowMargin As Integer = 2

	''' <summary>
	''' Loaded once from embedded resources found by name beside the DropShadow type; every call
	''' shares these images.
	''' </summary>
	Shared moShadowDownRight As Image = New Bitmap(GetType(DropShadow), "tshadowdownright.png")
	Shared moShadowDownLeft As Image = New Bitmap(GetType(DropShadow), "tshadowdownleft.png")
	Shared moShadowDown As Image = New Bitmap(GetType(DropShadow), "tshadowdown.png")
	Shared moShadowRight As Image = New Bitmap(GetType(DropShadow), "tshadowright.png")
	Shared moShadowTopRight As Image = New Bitmap(GetType(DropShadow), "tshadowtopright.png")

	' Static class, can't be constructed, private so it is not possible to construct a DropShadow type.
	Private Sub New()
	End Sub    

	' 	Draws a drop shadow around the specified control on the graphics given.
	'	@param aoGraphics the Graphics context in which to draw the drop shadow.
	'	@param aoControl the control for which to draw a shadow
	Public Shared Sub DrawShadow(aoGraphics As Graphics, aoControl As Control)
		'Static GraphicObjects. Ideally, we want to draw one texture, then render it many times instead of
		'rendering them hundreds of times, but TextureBrushes can't be static.
		Dim ShadowRightBrush As TextureBrush = New TextureBrush(moShadowRight, Drawing2D.WrapMode.Tile)
		Dim ShadowDownBrush As TextureBrush = New TextureBrush(moShadowDown, Drawing2D.WrapMode.Tile)

		With aoControl
			' Left, Top, Width and Height are in the parent's coordinates, so aoGraphics must draw
			' on the parent. Shifting each brush moves its tile origin onto the shadow edge
			' instead of the graphics origin.
			ShadowDownBrush.TranslateTransform(0, .Top + .Height)
			ShadowRightBrush.TranslateTransform(.Left + .Width, 0)

			'Because TextureBrushes tile instead of stretch, use Rectangles to draw the shadow bitmaps to the screen
			'instead of DrawImage, which is faster and allows you to draw a shadow of any size between the shadow size
			'and just over the size of the bitmaps ( 5 pixels bigger). Exclude the bottom-left corner of the shadowDown
			'to avoid the funny line between shadowright and shadow down.
			Dim shadowDownRect As Rectangle = New Rectangle(.Left + miShadowSize + miShadowMargin, .Top + .Height, .Width - (miShadowSize + miShadowMargin), miShadowSize)
			Dim shadowRightRect As Rectangle = New Rectangle(.Left + .Width, .Top + miShadowSize + miShadowMargin, miShadowSize, .Height - (miShadowSize + miShadowMargin))

			aoGraphics.FillRectangle(ShadowDownBrush, shadowDownRect)
			aoGraphics.FillRectangle(ShadowRightBrush, shadowRightRect)

			' The corners fill the strip ends. In that example they sit at (110, 22) top-right,
			' (110, 70) bottom-right and (12, 70) bottom-left.
			aoGraphics.DrawImage(moShadowTopRight, New Rectangle(.Left + .Width, .Top + miShadowMargin, miShadowSize, miShadowSize))
			aoGraphics.DrawImage(moShadowDownRight, New Rectangle(.Left + .Width, .Top + .Height, miShadowSize, miShadowSize))
			aoGraphics.DrawImage(moShadowDownLeft, New Rectangle(.Left + miShadowMargin, .Top + .Height, miShadowSize, miShadowSize))

			ShadowDownBrush.Dispose()
			ShadowRightBrush.Dispose()
			ShadowDownBrush = Nothing
			ShadowRightBrush = Nothing
		End With
	End Sub
End Class
