Option Explicit On
Option Strict On
Option Infer Off

''' <summary>
''' No member has value 1, so casting 1 gives an unnamed value; unset fields read as Undefined.
''' </summary>
Public Enum eSectionType As Integer

  ''' <summary>
  ''' Section type is undefined or unknown/
  ''' </summary>
  Undefined = 0

	''' <summary>
	''' Section type is a generic stationing setion (between full sections).
	''' </summary>
  Generic = 2

	''' <summary>
	''' Section type is a Full section.
	''' </summary>
  Full = 3

	''' <summary>
	''' Section type is a Fake section which is not to be inluded in any formal output.
	''' </summary>
	Ignore = 4

End Enum
