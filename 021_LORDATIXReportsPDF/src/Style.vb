''' <summary>
''' Bundles a Verdana font of a given size with top and bottom margins and an outline level, all
''' fixed by the constructor and read-only afterwards.
''' </summary>
Friend Structure Style

	Private moFont As Drawing.Font
	Private mfMarginTop As Single
	Private mfMarginBottom As Single
	Private miOutlineLevel As Integer

	''' <summary>
	''' A structure can also be created without this constructor, which leaves Font as Nothing and
	''' the margins and level at zero.
	''' </summary>
	Sub New(ByVal afFontSize As Single, _
				   ByVal afMarginTop As Single, _
				   ByVal afMarginBottom As Single, _
				   ByVal aiOutlineLevel As Integer)

		moFont = New Drawing.Font("Verdana", afFontSize)
		mfMarginTop = afMarginTop
		mfMarginBottom = afMarginBottom
		miOutlineLevel = aiOutlineLevel
	End Sub

	Public ReadOnly Property Font() As Drawing.Font
		Get
			Return moFont
		End Get
	End Property

	Public ReadOnly Property MarginBottom() As Single
		Get
			Return mfMarginBottom
		End Get
	End Property

	Public ReadOnly Property MarginTop() As Single
		Get
			Return mfMarginTop
		End Get
	End Property

	Public ReadOnly Property OutlineLevel() As Integer
		Get
			Return miOutlineLevel
		End Get
	End Property

End Structure
