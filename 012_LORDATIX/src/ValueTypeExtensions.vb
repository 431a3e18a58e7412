' Extension helpers for validity checks on strings, floating-point values and WPF points, packing
' a color into an integer, and prefix search in string arrays. A non-instantiable WindowState
' class maps its enum values to names.
Imports System.Drawing
Imports System.Runtime.CompilerServices
Imports System.Windows

Public Module ValueTypeExtensions
	''' <summary>
	''' Returns False for Nothing or empty, because the function falls through to its default value.
	''' </summary>
	<Extension()> Public Function IsNotEmpty(ByVal asText As String) As Boolean
		If Not String.IsNullOrEmpty(asText) Then Return asText.Length <> 0
	End Function

	<Extension()> Public Function IsValid(ByVal afValue As Double) As Boolean
		' Accepts any finite number; NaN and both infinities are rejected.
		Return (Not Double.IsInfinity(afValue)) AndAlso (Not Double.IsNaN(afValue))
	End Function

	<Extension()> Public Function IsValid(ByVal afValue As Single) As Boolean
		Return (Not Single.IsInfinity(afValue)) AndAlso (Not Single.IsNaN(afValue))
	End Function

	<Extension()> Public Function IsNotZero(ByVal aoValue As System.Windows.Point) As Boolean
		' True only when both coordinates are non-zero; a point on either axis gives False.
		Return aoValue.X <> 0 AndAlso aoValue.Y <> 0
	End Function

	<Extension()> Public Function IsValid(ByVal aoValue As System.Windows.Point) As Boolean
		' Infinite coordinates still count as valid; only NaN is rejected.
		Return (Not Double.IsNaN(aoValue.X)) AndAlso (Not Double.IsNaN(aoValue.Y))
	End Function

	<Extension()> Public Function ToABGR(ByVal aoValue As Drawing.Color) As Integer
		' Alpha goes in the top byte, then blue, then green, with red in the lowest byte.
		Return (CInt(aoValue.A) << 24) + (CInt(aoValue.B) << 16) + (CInt(aoValue.G) << 8) + aoValue.R
	End Function

	''' <summary>
	''' Returns True on the first element that starts with asMatch under the given comparison, and
	''' False otherwise, including for an empty array.
	''' </summary>
	<Extension()> Public Function ExistsStartWith(asValues() As String, ByVal asMatch As String, ByVal aiStringComparison As StringComparison) As Boolean
		For i As Integer = 0 To asValues.Length - 1
			If asValues(i).StartsWith(asMatch, aiStringComparison) Then Return True
		Next
	End Function

End Module

Public NotInheritable Class WindowState
	<System.Reflection.Obfuscation(Exclude:=True)>
	Public Enum eWindowState
		Normal = 0
		Minimized = 1
		Maximized = 2
	End Enum

	Private Sub New()
		' no instances
	End Sub

	''' <summary>
	''' Shadows hides Object.ToString for this shared use. A value outside the three members returns
	''' Nothing.
	''' </summary>
	Public Shared Shadows Function ToString(ByVal aiType As eWindowState) As String
		Select Case aiType
			Case eWindowState.Maximized : Return "Maximized"
			Case eWindowState.Minimized : Return "Minimized"
			Case eWindowState.Normal : Return "Normal"
		End Select
	End Function
End Class
