' Holds the continuous results of one RQ analysis in a LORDATIX property container, together with
' the enum-backed property that records which RQ index is in use. The constructor registers
' property slots 1 to 4, and the typed getters read those same keys back, so the keys and data
' types in the constructor must stay matched to the getters. The histogram results and the
' deviation segment list are plain members outside the property bag. SetUnitSystem therefore
' forwards the unit switch to them by hand.
#Region " Imports "

Option Explicit On
Option Strict On

#End Region

Namespace Analyses.RQ

	Public NotInheritable Class ResultsContinuous
		Inherits LORDATIX.TGClass

#Region " Constructors "

		''' <summary>
		''' RN and TwoProfileRN take the empty Case branches, so their cropped output gets no metric
		''' or English unit pair. Every other index, including Undefined, gets one.
		''' </summary>
		Public Sub New(ByVal aiRQIndex As RQIndexType.eRQType)
			MyBase.New()

			' Key 1 holds the cropped output values, keys 2 and 3 hold the start and stop index of
			' the crop in the uncropped data, and key 4 holds the per-sample leave-out statuses.
			Me.Properties.Add(1, LORDATIX.Properties.eDataType.Single_Array)
			Me.Properties.Add(2, LORDATIX.Properties.eDataType.Int32)
			Me.Properties.Add(3, LORDATIX.Properties.eDataType.Int32)
			Me.Properties.Add(4, LORDATIX.Properties.eDataType.Int32_Array)

			'Initialize Unit System
			Select Case aiRQIndex
				Case RQIndexType.eRQType.RN
				Case RQIndexType.eRQType.TwoProfileRN
				Case Else
					Me.OutputCropped.InitializeUnits(Application.Options.UseMetric, LORDATIX.eUnit.MetersPerKilometer, LORDATIX.eUnit.InchesPerMile)
			End Select
			' Each instance gets its own histogram and an empty segment collection, so the
			' segments property never returns Nothing.
			Me.moHistogramResults = New HistogramResults(aiRQIndex)
			Me.moDeviationSegments = New System.Collections.ObjectModel.Collection(Of SegmentStats)

		End Sub

#End Region
#Region " Members "
		Private moHistogramResults As HistogramResults
		Private moDeviationSegments As System.Collections.ObjectModel.Collection(Of SegmentStats)
#End Region

#Region " Properties "

		Public ReadOnly Property OutputCropped() As LORDATIX.Properties.TGSingleArray
			Get
				Return CType(Me.Properties.Item(1), LORDATIX.Properties.TGSingleArray)
			End Get
		End Property

		Public ReadOnly Property UncroppedStartIndex() As LORDATIX.Properties.TGInt32
			Get
				Return CType(Me.Properties.Item(2), LORDATIX.Properties.TGInt32)
			End Get
		End Property

		Public ReadOnly Property UncroppedStopIndex() As LORDATIX.Properties.TGInt32
			Get
				Return CType(Me.Properties.Item(3), LORDATIX.Properties.TGInt32)
			End Get
		End Property

		''' <summary>
		''' Returns the live collection and not a copy, so callers add segments directly and
		''' SetUnitSystem later reaches them.
		''' </summary>
		Public ReadOnly Property DeviationSegments() As IList(Of SegmentStats)
			Get
				Return Me.moDeviationSegments
			End Get
		End Property

		Public ReadOnly Property HistogramResults() As HistogramResults
			Get
				Return Me.moHistogramResults
			End Get
		End Property

		Public ReadOnly Property LeaveOutStatusCropped() As LORDATIX.Properties.TGInt32Array
			Get
				Return CType(Me.Properties.Item(4), LORDATIX.Properties.TGInt32Array)
			End Get
		End Property

#End Region

#Region " Methods "

		''' <summary>
		''' The base call only switches the registered properties. The histogram and each segment
		''' sit outside the property bag and must be switched here, or they would keep the old
		''' units.
		''' </summary>
		Public Overrides Sub SetUnitSystem(ByVal abMetric As Boolean)
			MyBase.SetUnitSystem(abMetric)

			Me.moHistogramResults.SetUnitSystem(abMetric)
			For Each segment As SegmentStats In Me.DeviationSegments
				segment.SetUnitSystem(abMetric)
			Next

		End Sub


#End Region

	End Class

	''' <summary>
	''' Stores an eRQType as the integer value of a LORDATIX Int32 property, so it can be saved and
	''' tracked for changes like other properties.
	''' </summary>
	Public NotInheritable Class RQIndexType
		Inherits LORDATIX.Properties.TGInt32

		Public Enum eRQType
			Undefined
			IRI
			PTRN
			RN
			HRI 	' Human Response Index
			MRI	 	' Multiple Response Index
			TwoProfileRN
			HRIandIRI
			MRIandIRI
			WIM	' Walking Impact Measure
		End Enum

#Region " Constructors "

		Public Sub New(ByVal aiID As Integer)
			MyBase.New()

			Me.ID = aiID
			Me.DataType = LORDATIX.Properties.eDataType.IDRQType
			Me.moReady.Push(True)
		End Sub

#End Region

#Region " Methods "

		Public Function GetValue() As eRQType
			Return CType(Me.miValue, eRQType)
		End Function

		Public Sub SetValue(ByVal Value As eRQType)
			' When the value is unchanged, the method returns before OnValueChanged, so assigning
			' the same index twice raises no change notification.
			If Me.miValue = CInt(Value) Then Exit Sub

			Me.miValue = CInt(Value)
			MyBase.OnValueChanged()
		End Sub

		''' <summary>
		''' This is declared Shadows and not Overrides, so a call through a base-typed reference
		''' runs the base ToString instead of this lookup.
		''' </summary>
		Public Shadows Function ToString() As String
			Return ToString(Me.GetValue())
		End Function

		Public Shadows Shared Function ToString(ByVal Value As eRQType) As String
			Select Case Value
				Case eRQType.HRI			' = 4 'Human Response Index
					Return My.Resources.Strings.RqHRI
				Case eRQType.HRIandIRI	' = 7 'User Defined Index, two algorithms; HRI and IRI
					Return My.Resources.Strings.HRIandIRI
				Case eRQType.IRI		' = 1
					Return My.Resources.Strings.RqIRI
				Case eRQType.MRI		' = 5 'Multiple Response Index
					Return My.Resources.Strings.RqMRI
				Case eRQType.MRIandIRI	' = 8 'User Defined Index, two algorithms; MRI and IRI
					Return My.Resources.Strings.MRIandIRI
				Case eRQType.RN			' = 3
					Return My.Resources.Strings.RqRoughnessNumber
				Case eRQType.TwoProfileRN '=  6
					Return My.Resources.Strings.RqTwoProfileRoughnessNum
				Case eRQType.WIM		' = 9
					Return My.Resources.Strings.RqWalkingImpactMeasure
			End Select
			' Undefined and PTRN have no Case, so they reach this line and return Nothing.
			Return Nothing
		End Function

#End Region

	End Class
End Namespace
