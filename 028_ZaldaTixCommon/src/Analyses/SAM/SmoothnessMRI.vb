' Computes the MRI ride-quality index in continuous and fixed-interval forms from a pair of
' profiles. Each Analyze method checks the requested index and the profile count, configures a
' filter from the inputs and the file's sample interval, and runs it. It then post-processes the
' result in place and returns it in a collection of at most one item. ValidateSelection decides
' beforehand whether a selection qualifies.
Imports LORDATIX.Profiles

Namespace Analyses.SAM
Public NotInheritable Class SmoothnessMRI
	Inherits ISmoothnessAnalysis
	'From ISmoothnessAnalysis 

	Friend Overrides Function AnalyzeContinuous(
		aExpansion As ExpandedSelection, 
		aProfiles As IReadOnlyCollection(Of Single()), 
		aRQInputs As RideQualityInputs) As ObjectModel.Collection(Of RQ.ResultsContinuous)
		
		'New Stuff 10/12/2022 8:37:51 AM 
		Dim colResults As New ObjectModel.Collection(Of RQ.ResultsContinuous)
		'create our filter also

		If aRQInputs.RideQualityIndex = RideQualityIndex.MRI Then
			' If aProfiles is Nothing, the ?. comparison gives Nothing, which If treats as False.
			' A missing or wrongly sized profile set therefore returns an empty collection rather
			' than raising an error.
			If aProfiles?.Count = 2 Then 'verify that profiles exist
				Dim sngSegmentLength As Single = aRQInputs.SegmentLength.GetValue(CType(7, LORDATIX.Units.eUnit)) 'create miniRef

				'Set up Filter
				Dim oFilter As New RQ.FilterContinuous
				oFilter.LocationOffset = aExpansion.Section.StartIndex
				oFilter.RQIndex = RideQualityIndex.MRI
				oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(CType(7, LORDATIX.Units.eUnit))
				oFilter.SegmentLength = sngSegmentLength
				' The continuous threshold is read in meters per meter. FindContinuousDeviations
				' reads the filter output in the same unit, so the comparison there uses matching
				' units.
				oFilter.Threshold = aRQInputs.Threshold.GetValue(LORDATIX.Units.eUnit.MeterPerMeter)
				oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue

				Dim aiLOs() As Integer = Common.Utils.MarkLeaveOutsForAnalysis(aExpansion, sngSegmentLength)
				Dim oResult As RQ.ResultsContinuous = oFilter.RunFilter(aProfiles(0), aProfiles(1), aiLOs)
				If oResult IsNot Nothing Then
					'Denote where the applicable deviation segments are

					FindContinuousDeviations(oResult, oFilter.Threshold)
					CreateHistogram(aExpansion.File, aRQInputs, oResult, False)
					CreateSegmentRoutes(aExpansion.File, oResult.DeviationSegments)
					colResults.Add(oResult)
				End If
			End If
		End If
		Return colResults
	End Function

	Friend Overrides Function AnalyzeFixedInterval(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aLeaveOutStatus As IReadOnlyCollection(Of Integer), aRQInputs As RideQualityInputs) As ObjectModel.Collection(Of RQ.ResultsFixed)
		Dim colResults = New ObjectModel.Collection(Of RQ.ResultsFixed)

		If aRQInputs.RideQualityIndex = RideQualityIndex.MRI Then
			If aProfiles?.Count = 2 Then
				Dim oResults = New RQ.ResultsFixed()

				' SegmentStats is filled before RunFilter receives oResults. CreateSegmentRoutes
				' later uses the same segment list.
				CreateSegments(aExpansion.File, aExpansion.Section.Key, aRQInputs.SegmentLength.GetValue(CType(7, LORDATIX.Units.eUnit)), aLeaveOutStatus, oResults.SegmentStats)

				Dim oFilter As New RQ.FilterFixed()
				oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(CType(7, LORDATIX.Units.eUnit))
				oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue
				oFilter.RQIndex = RideQualityIndex.MRI
				oFilter.Threshold = aRQInputs.Threshold.GetValue(LORDATIX.Units.eUnit.MetersPerKM)

				Dim bRet = oFilter.RunFilter(aProfiles(0), aProfiles(1), oResults)
				If bRet = True Then
					CreateSegmentRoutes(aExpansion.File, oResults.SegmentStats)
					colResults.Add(oResults)
				End If
			End If
		End If
		Return colResults
	End Function

	Friend Overrides Function ValidateSelection(aiNumSelections As Integer, aoExpansion As ExpandedSelection) As String
		Dim bValid As Boolean
		Dim sMsg As String

		' bValid starts False, so any selection count other than one returns the left/right
		' validation message.
		If aiNumSelections = 1 Then
			bValid = aoExpansion.File.Profiles.Contains(eChannelType.Left) AndAlso aoExpansion.File.Profiles.Contains(eChannelType.Right)
		End If

		If bValid Then
			sMsg = ""
		Else
			sMsg = Languages.Strings.ValidationOneLeftRight
		End If

		Return sMsg
	End Function

	Private Shared Sub FindContinuousDeviations(aResult As RQ.ResultsContinuous, aThreshold As Single)
		Common.Utils.FindDefectsPeak(aResult.OutputCropped.GetValues(LORDATIX.Units.eUnit.MeterPerMeter),
						aThreshold,
						True,
						aResult.UncroppedStartIndex.GetValue(),
						aResult.LeaveOutStatusCropped.GetValues(),
						aResult.DeviationSegments)

		' Each found segment is given the units meters per meter, inches per mile and meters per
		' km. The first matches the unit the output values were searched in.
		For Each oSeg In aResult.DeviationSegments
			oSeg.Value.InitializeUnits(LORDATIX.Units.eUnit.MeterPerMeter, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MetersPerKM)
		Next
	End Sub
End Class
End Namespace
