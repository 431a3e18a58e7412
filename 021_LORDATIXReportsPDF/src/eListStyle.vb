''' <summary>
''' Selects how list items are marked: no marker, or a bullet.
''' </summary>
Public Enum eListStyle
	None = 0
	Bullet = 1
End Enum
