' Computes the HRI ride-quality index from a pair of profiles analyzed together, giving at most
' one result per call in each mode. The continuous path runs a filter over both profiles with
' leave-out marks. It then finds deviations above the threshold, builds a histogram and attaches
' routes to the deviation segments. The fixed-interval path lays out segments first, runs the
' filter and adds routes only when the filter reports success. Both paths return an empty
' collection when the inputs ask for another index.
Imports System.Collections.ObjectModel
Imports LORDATIX.Geometry
Imports LORDATIX.Profiles
Imports System.Linq
Imports LORDATIX.Properties
Imports ZaldaTix.Common.Analyses.RQ

Namespace Analyses.SAM

   Public NotInheritable Class SmoothnessHRI
      Inherits ISmoothnessAnalysis

      Friend Overrides Function AnalyzeContinuous(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aRQInputs As RideQualityInputs) As Collection(Of ResultsContinuous)
         Dim aiLeaveOutStatus As Integer()
         Dim fInterval As Single
         Dim oFilter As FilterContinuous
         Dim oResult As ResultsContinuous
         Dim oResults As Collection(Of ResultsContinuous) = New Collection(Of ResultsContinuous)

         If aRQInputs.RideQualityIndex = RideQualityIndex.HRI Then
            ' Exactly two profiles are needed. A Nothing collection makes the comparison Nothing,
            ' which If treats as False, so the result is empty.
            If aProfiles?.Count = 2 Then
               ' The segment length in metres serves both as the filter's segment length and as
               ' the interval for marking leave-outs.
               fInterval = aRQInputs.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters)

               oFilter = New FilterContinuous()
               oFilter.LocationOffset = aExpansion.Section.StartIndex
               oFilter.RQIndex = RideQualityIndex.HRI
               oFilter.SampleInterval = aExpansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters)
               oFilter.SegmentLength = fInterval
               ' The continuous threshold is taken in inches per mile, the same unit that
               ' FindContinuousDeviations reads the output in.
               oFilter.Threshold = aRQInputs.Threshold.GetValue(LORDATIX.Units.eUnit.InchesPerMile)
               oFilter.Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue

               aiLeaveOutStatus = Utils.MarkLeaveOutsForAnalysis(aExpansion, fInterval)

               oResult = oFilter.RunFilter(aProfiles.ElementAtOrDefault(0), aProfiles.ElementAtOrDefault(1), aiLeaveOutStatus)

               If oResult IsNot Nothing Then
                  ' Deviations must be found before routes are created, because
                  ' CreateSegmentRoutes works on the DeviationSegments that this step fills.
                  FindContinuousDeviations(oResult, oFilter.Threshold)
                  CreateHistogram(aExpansion.File, aRQInputs, oResult, False)

                  Globals.CreateSegmentRoutes(aExpansion.File, oResult.DeviationSegments)

                  oResults.Add(oResult)
               End If
            End If
         End If

         Return oResults
      End Function

      Friend Overrides Function AnalyzeFixedInterval(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aLeaveOutStatus As IReadOnlyCollection(Of Integer), aRQInputs As RideQualityInputs) As Collection(Of ResultsFixed)
         Dim oResults As Collection(Of ResultsFixed) = New Collection(Of ResultsFixed)
         Dim oResult As ResultsFixed

         If aRQInputs.RideQualityIndex = RideQualityIndex.HRI Then
            If aProfiles?.Count = 2 Then
               oResult = New ResultsFixed()
               ' Segments are laid into oResult.SegmentStats before the filter runs, and the
               ' filter then receives that same oResult.
               Globals.CreateSegments(aExpansion.File, aExpansion.Section.Key, aRQInputs.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters), aLeaveOutStatus, oResult.SegmentStats)

               ' Unlike the continuous path, the fixed-interval threshold is read in metres per
               ' kilometre.
               Dim oFilter As FilterFixed = New FilterFixed() With {.SampleInterval = aExpansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters),
                                                                    .Use250Filter = aExpansion.WavelengthFilterInputs.Apply250Filter.GetValue,
                                                                    .RQIndex = RideQualityIndex.HRI,
                                                                    .Threshold = aRQInputs.Threshold.GetValue(LORDATIX.Units.eUnit.MetersPerKM)}

               ' When RunFilter returns False, the segments already created are dropped along with
               ' oResult and nothing is added.
               If oFilter.RunFilter(aProfiles.ElementAtOrDefault(0), aProfiles.ElementAtOrDefault(1), oResult) Then
                  Globals.CreateSegmentRoutes(aExpansion.File, oResult.SegmentStats)
                  oResults.Add(oResult)
               End If
            End If
         End If

         Return oResults
      End Function

      Friend Overrides Function ValidateSelection(aiNumSelections As Integer, aoExpansion As ExpandedSelection) As String
         Dim bSuccess As Boolean

         If aiNumSelections = 1 Then
            ' Only a single selection whose file has both right and left channels passes. For
            ' example, two selections leave bSuccess at its default False, so the message is
            ' returned.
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
            ' Each deviation value gets its units only after detection, listing inches per mile,
            ' the unit the peaks were found in.
            oSegment.Value.InitializeUnits(LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.InchesPerMile, LORDATIX.Units.eUnit.MillimeterPerMeter)
         Next
      End Sub

   End Class

End Namespace
