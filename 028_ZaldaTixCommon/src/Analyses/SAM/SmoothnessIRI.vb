' Computes the IRI ride-quality index for each profile on its own, giving one result per profile
' whose filter run succeeds. Each path configures a single filter once and reuses it for every
' profile in turn, along with one set of leave-out marks or the passed-in leave-out status.
' Continuous results then get threshold deviations, a histogram and deviation routes;
' fixed-interval results get segment routes. When the inputs ask for another index, both paths
' return an empty collection.
Imports System.Collections.ObjectModel
Imports LORDATIX.Geometry
Imports LORDATIX.Profiles
Imports System.Linq
Imports LORDATIX.Properties
Imports ZaldaTix.Common.Analyses.RQ

Namespace Analyses.SAM

   Public NotInheritable Class SmoothnessIRI
      Inherits ISmoothnessAnalysis

      Friend Overrides Function AnalyzeFixedInterval(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aLeaveOutStatus As IReadOnlyCollection(Of Integer), aRQInputs As RideQualityInputs) As Collection(Of ResultsFixed)
         Dim oResults As Collection(Of ResultsFixed) = New Collection(Of ResultsFixed)
         Dim oResult As ResultsFixed

         If aRQInputs.RideQualityIndex = RideQualityIndex.IRI Then
            ' One filter serves every profile, so its settings must not depend on which profile is
            ' being run.
            Dim oFilter As FilterFixed = New FilterFixed()

            oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue
            oFilter.RQIndex = RideQualityIndex.IRI
            oFilter.Threshold = aRQInputs.Threshold.GetValue(LORDATIX.Units.eUnit.MetersPerKM)

            For Each aoProfile As Single() In aProfiles
               ' A fresh ResultsFixed for each profile keeps each profile's segment statistics
               ' separate.
               oResult = New ResultsFixed()

               ' Segments are rebuilt for each profile from the same file, section key, segment
               ' length and leave-out status.
               Globals.CreateSegments(aExpansion.File, aExpansion.Section.Key, aRQInputs.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), aLeaveOutStatus, oResult.SegmentStats)

               ' A profile whose run fails is skipped, so there can be fewer results than
               ' profiles; for example, two profiles with one failure give one result.
               If oFilter.RunFilter(aoProfile, oResult) Then
                  Globals.CreateSegmentRoutes(aExpansion.File, oResult.SegmentStats)
                  oResults.Add(oResult)
               End If
            Next
         End If

         Return oResults
      End Function

      Friend Overrides Function AnalyzeContinuous(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aRQInputs As RideQualityInputs) As Collection(Of ResultsContinuous)
         Dim aiLeaveOutStatus As Integer()
         Dim fInterval As Single
         Dim oFilter As FilterContinuous
         Dim oResult As ResultsContinuous
         Dim oResults As Collection(Of ResultsContinuous) = New Collection(Of ResultsContinuous)

         If aRQInputs.RideQualityIndex = RideQualityIndex.IRI Then
            fInterval = aRQInputs.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters)

            oFilter = New FilterContinuous()
            oFilter.LocationOffset = aExpansion.Section.StartIndex
            oFilter.RQIndex = RideQualityIndex.IRI
            oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
            oFilter.SegmentLength = fInterval
            oFilter.Threshold = aRQInputs.Threshold.GetValue(LORDATIX.Units.eUnit.InchesPerMile)
            oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue
            ' Leave-outs are marked once and reused for every profile, because they are built only
            ' from the selection and the segment length.
            aiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(aExpansion, fInterval)

            For Each aoProfile As Single() In aProfiles
               ' Unlike HRI, no profile count is checked here; each array is run alone.
               oResult = oFilter.RunFilter(aoProfile, aiLeaveOutStatus)

               If oResult IsNot Nothing Then
                  FindContinuousDeviations(oResult, oFilter.Threshold)
                  CreateHistogram(aExpansion.File, aRQInputs, oResult, False)

                  Globals.CreateSegmentRoutes(aExpansion.File, oResult.DeviationSegments)

                  oResults.Add(oResult)
               End If
            Next
         End If

         Return oResults
      End Function

      Friend Overrides Function ValidateSelection(aiNumSelections As Integer, aoExpansion As ExpandedSelection) As String
         Dim bSuccess As Boolean

         If aiNumSelections = 1 Then
            ' Both a right and a left channel are required here too, even though each profile is
            ' analyzed separately.
            bSuccess = aoExpansion.File.Profiles.Contains(eChannelType.Right) AndAlso
                       aoExpansion.File.Profiles.Contains(eChannelType.Left)
         End If

         If bSuccess Then
            Return ""
         Else
            Return Languages.Strings.ValidationOneLeftRight
         End If
      End Function

      Private Shared Sub FindContinuousDeviations(aResult As ResultsContinuous, aThreshold As Single)
         Utils.FindDefectsPeak(aResult.OutputCropped.GetValues(LORDATIX.Units.eUnit.InchesPerMile), aThreshold, True, aResult.UncroppedStartIndex.GetValue, aResult.LeaveOutStatusCropped.GetValues, aResult.DeviationSegments)

         For Each oSegment In aResult.DeviationSegments
            oSegment.Value.InitializeUnits(LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
         Next
      End Sub
   End Class

End Namespace
