' Keeps a PSD chart choice as an integer in the inherited TGInt32 value, converting it to and from
' eChartType and to localized text for display.
Imports LORDATIX.Properties

Namespace Analyses.PSD
Public NotInheritable Class ChartType
	Inherits TGInt32

	Public Enum eChartType
		None = 0
		ElevationWaveLength = 1
		ElevationWaveNumber = 2
		SlopeWaveLength = 3
		SlopeWaveNumber = 4
	End Enum

	Public Sub New(ByVal aiID As Integer)
		MyBase.ID = aiID
		MyBase.DataType = eDataType.DTInheritedInt32
		moReady.Push(True)
	End Sub

	Public Function GetValue() As eChartType
		' There is no range check, so a stored integer outside 0 to 4 comes back as an unnamed
		' eChartType value, which ToString turns into an empty string.
		Return CType(miValue, eChartType)
	End Function

	Public Sub SetValue(ByVal Value As eChartType)
		miValue = CInt(Value)
	End Sub

	Public Overloads Function ToString() As String
		Return ToString(GetValue)
	End Function

	Public Overloads Shared Function ToString(ByVal Value As eChartType) As String
		Select Case Value
			Case eChartType.None
				Return ""
			Case eChartType.ElevationWaveLength
				Return Languages.Strings.PSDChartElevationWaveLength
			Case eChartType.ElevationWaveNumber
				Return Languages.Strings.PSDChartElevationWaveNumber
			Case eChartType.SlopeWaveLength
				Return Languages.Strings.PSDChartSlopeWaveLength
			Case eChartType.SlopeWaveNumber
				Return Languages.Strings.PSDChartSlopeWaveNumber
			' Values outside the declared members also yield empty text, the same as None.
			Case Else
				Return ""
		End Select
	End Function

End Class
End Namespace
