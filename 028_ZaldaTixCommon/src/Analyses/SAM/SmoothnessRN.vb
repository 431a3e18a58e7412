' Computes the RN ride-quality index in continuous and fixed-interval forms from a pair of
' profiles, following the same steps as the MRI class. Both Analyze methods return an empty
' collection unless RN is requested, two profiles are given and the filter succeeds. Thresholds
' and filter output are read in their default units, and no units are set on the deviation
' segments found.
Imports LORDATIX.Profiles

Namespace Analyses.SAM
Public NotInheritable Class SmoothnessRN
	Inherits ISmoothnessAnalysis
	'From ISmoothnessAnalysis 

	Friend Overrides Function ValidateSelection(aiNumSelections As Integer, aoExpansion As ExpandedSelection) As String
		Dim bValid As Boolean
		Dim sMsg As String

		' With bValid defaulting to False, zero or several selections fail validation just as a
		' file lacking either side does.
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
	Friend Overrides Function AnalyzeContinuous(
		aExpansion As ExpandedSelection,
		aProfiles As IReadOnlyCollection(Of Single()),
		aRQInputs As RideQualityInputs) As ObjectModel.Collection(Of RQ.ResultsContinuous)

		'New Stuff 10/12/2022 8:37:51 AM 
		Dim colResults As New ObjectModel.Collection(Of RQ.ResultsContinuous)
		'create our filter also

		If aRQInputs.RideQualityIndex = RideQualityIndex.RN Then 'we are computing index RN	
			' A Nothing profile collection makes this test Nothing, treated as False, so the
			' method returns an empty collection.
			If aProfiles?.Count = 2 Then 'verify that profiles exist
				'Set up Filter 

				Dim sngSegmentLength As Single = aRQInputs.SegmentLength.GetValue(CType(7, LORDATIX.Units.eUnit)) 'create miniRef
				Dim oFilter As New RQ.FilterContinuous
				oFilter.LocationOffset = aExpansion.Section.StartIndex
				oFilter.RQIndex = RideQualityIndex.RN
				oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(CType(7, LORDATIX.Units.eUnit))
				oFilter.SegmentLength = sngSegmentLength
				' No unit is given here, and FindContinuousDeviations reads the output without one
				' too. Both therefore come in their default units.
				oFilter.Threshold = aRQInputs.Threshold.GetValue()
				oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue

				Dim aiLOs() As Integer = Common.Utils.MarkLeaveOutsForAnalysis(aExpansion, sngSegmentLength)
				Dim oResult As RQ.ResultsContinuous = oFilter.RunFilter(aProfiles(0), aProfiles(1), aiLOs)
				If oResult IsNot Nothing Then
					'Denote where the applicable deviation segments are
					FindContinuousDeviations(oResult, oFilter.Threshold)
					' The final argument is True here, while the MRI class passes False.
					CreateHistogram(aExpansion.File, aRQInputs, oResult, True)
					CreateSegmentRoutes(aExpansion.File, oResult.DeviationSegments)
					colResults.Add(oResult)
				End If
			End If
		End If

		Return colResults
	End Function

	Friend Overrides Function AnalyzeFixedInterval(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aLeaveOutStatus As IReadOnlyCollection(Of Integer), aRQInputs As RideQualityInputs) As ObjectModel.Collection(Of RQ.ResultsFixed)
		Dim colResults = New ObjectModel.Collection(Of RQ.ResultsFixed)

		If aRQInputs.RideQualityIndex = RideQualityIndex.RN Then
			If aProfiles?.Count = 2 Then
				Dim oResults = New RQ.ResultsFixed()

				' Segments are built from the leave-out status before RunFilter is given oResults,
				' and the same SegmentStats then feed CreateSegmentRoutes.
				CreateSegments(aExpansion.File, aExpansion.Section.Key, aRQInputs.SegmentLength.GetValue(CType(7, LORDATIX.Units.eUnit)), aLeaveOutStatus, oResults.SegmentStats)

				Dim oFilter As New RQ.FilterFixed()
				oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(CType(7, LORDATIX.Units.eUnit))
				oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue
				oFilter.RQIndex = RideQualityIndex.RN
				oFilter.Threshold = aRQInputs.Threshold.GetValue()

				Dim bRet = oFilter.RunFilter(aProfiles(0), aProfiles(1), oResults)
				If bRet = True Then
					CreateSegmentRoutes(aExpansion.File, oResults.SegmentStats)
					colResults.Add(oResults)
				End If
			End If
		End If

		Return colResults
	End Function

	Private Shared Sub FindContinuousDeviations(aResult As RQ.ResultsContinuous, aThreshold As Single)
		' Passes the cropped output, threshold, uncropped start index and cropped leave-out status
		' to FindDefectsPeak, with the flag False where MRI passes True. Found segments land in
		' aResult.DeviationSegments.
		Common.Utils.FindDefectsPeak(aResult.OutputCropped.GetValues(),
						aThreshold,
						False,
						aResult.UncroppedStartIndex.GetValue(),
						aResult.LeaveOutStatusCropped.GetValues(),
						aResult.DeviationSegments)
	End Sub

End Class
End Namespace
