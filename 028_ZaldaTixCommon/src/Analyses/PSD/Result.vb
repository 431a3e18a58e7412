' Holds one PSD result as four single-precision arrays stored in the inherited Properties
' collection under private eProperty keys. The constructor registers the entries, then gives each
' its foot-based or meter-based unit according to abUsingMetric. The public getters fetch an entry
' by key and cast it to TGSingleArray.
Imports LORDATIX.Properties


Namespace Analyses.PSD
Public NotInheritable Class Result
	Inherits TGClass

	Private Enum eProperty
		WaveLength = 1
		WaveNumber = 2
		Elevation = 3
		Slope = 4
	End Enum

	Private ReadOnly Property Item(ByVal aiID As eProperty) As IProperty
		Get
			Return Me.Properties(aiID)
		End Get
	End Property

	Public ReadOnly Property WaveLength() As TGSingleArray
		Get
			Return CType(Item(eProperty.WaveLength), TGSingleArray)
		End Get
	End Property

	Public ReadOnly Property WaveNumber() As TGSingleArray
		Get
			Return CType(Item(eProperty.WaveNumber), TGSingleArray)
		End Get
	End Property

	Public ReadOnly Property Elevation() As TGSingleArray
		Get
			Return CType(Item(eProperty.Elevation), TGSingleArray)
		End Get
	End Property

	Public ReadOnly Property Slope() As TGSingleArray
		Get
			Return CType(Item(eProperty.Slope), TGSingleArray)
		End Get
	End Property

	Friend Sub New(ByVal abUsingMetric As Boolean)
		MyBase.New()

		' Registration must come first, because the InitializeUnits calls below go through the
		' getters, which read these entries.
		Properties.Add(eProperty.WaveLength, "", eDataType.DTSingleArray)
		Properties.Add(eProperty.WaveNumber, "", eDataType.DTSingleArray)
		Properties.Add(eProperty.Elevation, "", eDataType.DTSingleArray)
		Properties.Add(eProperty.Slope, "", eDataType.DTSingleArray)

		Me.WaveLength.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.FeetPerCycle, LORDATIX.Units.eUnit.MeterPerCycle)
		Me.WaveNumber.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.CyclePerFeet, LORDATIX.Units.eUnit.CyclePerMeter)
		Me.Elevation.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.SQFeetFeetPerCycle, LORDATIX.Units.eUnit.SQMeterMeterPerCycle)
		' Slope reuses the per-cycle length units of WaveLength, not the squared units of
		' Elevation.
		Me.Slope.InitializeUnits(abUsingMetric, LORDATIX.Units.eUnit.FeetPerCycle, LORDATIX.Units.eUnit.MeterPerCycle)
	End Sub

End Class
End Namespace
