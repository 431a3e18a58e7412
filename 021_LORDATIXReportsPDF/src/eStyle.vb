''' <summary>
''' Paragraph styles: four heading levels numbered 1 to 4, then Normal.
''' </summary>
Public Enum eStyle
	None = 0
	Heading1 = 1
	Heading2 = 2
	Heading3 = 3
	Heading4 = 4
	Normal = 5
End Enum
