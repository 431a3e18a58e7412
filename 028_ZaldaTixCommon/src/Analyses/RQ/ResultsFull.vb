' Holds a single threshold statistic for one profile's full-length RQ result, stored as property
' key 1 in a LORDATIX property container. As in the continuous results, RN and TwoProfileRN skip
' the metric and English unit pair.
#Region " Imports "

Option Explicit On
Option Strict On

Imports LORDATIX.Properties

#End Region

Namespace Analyses.RQ
	
	' Results
	Public NotInheritable Class ResultsFull
		Inherits LORDATIX.TGClass
		
		' Types of properties.
		Private Enum eProperty
			ThresholdValue = 1
		End Enum
		
#Region " Constructors "
		
		Public Sub New(ByVal aiRQIndex As RQIndexType.eRQType)
			MyBase.New()
			
			Me.Properties.Add(1, String.Empty, LORDATIX.Properties.eDataType.Single)
			
			'Initialize Unit System
			Select Case aiRQIndex
				Case RQIndexType.eRQType.RN
				Case RQIndexType.eRQType.TwoProfileRN
				Case Else
					Me.Statistic.InitializeUnits(Application.Options.UseMetric, LORDATIX.eUnit.MetersPerKilometer, LORDATIX.eUnit.InchesPerMile)
			End Select
		End Sub
		
#End Region
		
#Region " Methods "
		
		' Get the property.
		Private Function GetProperty(ByVal aeID As eProperty) As IProperty
			' The enum value is used directly as the property key, so ThresholdValue must stay
			' equal to the key passed to Properties.Add in the constructor.
			Return Me.Properties(aeID)
		End Function
		
#End Region
		
#Region " Properties "
		
		Public ReadOnly Property Statistic() As TGSingle
			Get
				Return CType(Me.GetProperty(eProperty.ThresholdValue), TGSingle)
			End Get
		End Property
		
#End Region
	End Class
End Namespace
