' Base for smoothness analyses: derived classes check a selection and compute continuous and
' fixed-interval ride-quality results from profile arrays. It also supplies a shared histogram
' step that the derived continuous analyses run on each result once their filter has produced it.
Imports System.Collections.ObjectModel
Imports ZaldaTix.Common.Analyses.RQ
Imports LORDATIX.Geometry
Imports LORDATIX.Profiles

Namespace Analyses.SAM

   Public MustInherit Class ISmoothnessAnalysis
      ''' <summary>
      ''' Returns an empty string when the selection is acceptable and a message otherwise, as both
      ''' shown subclasses do.
      ''' </summary>
      Friend MustOverride Function ValidateSelection(aiNumSelections As Integer, aoExpansion As ExpandedSelection) As String
      Friend MustOverride Function AnalyzeContinuous(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aRQInputs As RideQualityInputs) As Collection(Of ResultsContinuous)
      Friend MustOverride Function AnalyzeFixedInterval(aExpansion As ExpandedSelection, aProfiles As IReadOnlyCollection(Of Single()), aLeaveOutStatus As IReadOnlyCollection(Of Integer), aRQInputs As RideQualityInputs) As Collection(Of ResultsFixed)

      Protected Shared Function CreateHistogram(aoFile As DataFile, aoRQInputs As RideQualityInputs, aoResults As ResultsContinuous, abReverseThreshold As Boolean) As Boolean
         ' A threshold or output without units is reported as eUnit.None instead of reading
         ' Unit.ID.
         Dim eThresholdUnit As LORDATIX.Units.eUnit = If(aoRQInputs.Threshold.HasUnits, aoRQInputs.Threshold.Unit.ID, LORDATIX.Units.eUnit.None)
         Dim eSourceUnit As LORDATIX.Units.eUnit = If(aoResults.OutputCropped.HasUnits, aoResults.OutputCropped.Unit.ID, LORDATIX.Units.eUnit.None)

         ' Leave-outs are marked over the uncropped start and stop indices, with the segment
         ' length in metres, the unit of the sample interval it is divided by.
         Dim aiLeaveOutStatus As Integer() = Utils.MarkLeaveOutsForAnalysis(aoFile, aoResults.UncroppedStartIndex.GetValue, aoResults.UncroppedStopIndex.GetValue, aoRQInputs.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters))
         ' abReverseThreshold is forwarded untouched to the filter; the IRI and HRI analyses both
         ' pass False.
         Dim oFilter As HistogramFilter = New HistogramFilter(aoRQInputs.Threshold.GetValue, eThresholdUnit, aoRQInputs.HistogramInputs, abReverseThreshold)
         Return oFilter.Analyze(aoResults.OutputCropped.GetValues, eSourceUnit, aiLeaveOutStatus, aoFile.SampleInterval, aoResults.HistogramResults)
      End Function

   End Class

End Namespace
