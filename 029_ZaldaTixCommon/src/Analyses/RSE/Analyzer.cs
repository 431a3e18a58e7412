using ZaldaTix.Common.Analyses.Screener;
using ZaldaTix.Common.Filters;
using System;
using System.Linq;
using LORDATIX.Profiles;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.RSE
{
    public class Analyzer : IAnalyzer
    {
        #region IAnalyzer Implementation

        public bool Analyze(Analysis analysis, DataFileCollection files)
        {
            bool lbError = false;
            #region Validate Analysis Parameters
            // Get the Straightedge Length for the analysis - the fortran code
            // takes the length in meters.
            float lfSELen = analysis.StraightedgeLength.GetValue(eUnit.Meters);
            #endregion Validate Analysis Parameters

            // Create a new filter
            var filter = new Filter(lfSELen);

            // Clear the analysis values
            analysis.Analyzed = false;
            analysis.Results.Clear();

            // Selections are sorted before the loop, so results are added in sorted order, and on
            // success SelectedProfiles[0] is the first of these.
            analysis.SelectedProfiles.Sort(files.AsReadOnlyDictionary());

            // Setup Analysis variables
            Result lResult;
            DataFile lFile;
            foreach (var lSelection in analysis.SelectedProfiles)
            {
                #region Get Profile
                lFile = files[lSelection.FileKey.GetValue()];
                float[] lfLongProf = lFile.GetElevationArray(lSelection.ProfileKey.GetValue(), lSelection.SectionKey.GetValue(), eUnit.Meters);
                float lfSI = lFile.SampleInterval.GetValue(eUnit.Meters);
                #endregion Get Profile

                #region Filter Profile
                if (lSelection.WavelengthFilterInputs.FilterType.GetValue() != eWavelengthFilterType.None)
                {
                    var lWFilter = new WavelengthFilter(lSelection.WavelengthFilterInputs);
                    lWFilter.OutputType = eFilterOutputType.Elevation;

                    // Apply the wavelength analysis filter.
                    WavelengthFilterResults lResults = lWFilter.RunFilter(lfSI, ref lfLongProf);

                    if (lResults.Success)
                    {
                        // The callback function returns the cropped values.
                        // The wavelength filter function "lWFilter.RunFilter" should return the un-cropped values (lordatixNull around it)
                        lfLongProf = lResults.UncroppedValues.GetValues();
                    }
                    else
                    {
                        lbError = true;
                        // The first failure stops the whole analysis, and results from selections
                        // already processed are kept but marked as not analyzed.
                        break;
                    }
                }
                #endregion Filter Profile

                // Do the Analysis
                DeviationResult res = filter.Analyze(lfSI, lfLongProf);

                if (res.Success)
                {
                    // Package up the results
                    lResult = new Result();
                    lResult.FortranEvent = res.FortranEvent;
                    lResult.SetUnitSystem(analysis.UsingMetric);

                    // convert the start indexes back to value relative to the whole file
                    Section sec = lFile.Sections[lSelection.SectionKey.GetValue()];
                    // The native indexes count from the start of the section, so adding the
                    // section start gives an index in the whole file; for example, 100 + 5 = 105.
                    lResult.UncroppedStartIndex.SetValue(sec.StartIndex + res.StartIndex);
                    lResult.UncroppedStopIndex.SetValue(sec.StartIndex + res.StopIndex);

                    // Prepare deviation result, copy the deviation and mark those out of bridge.
                    int lCopyOffset = res.StartIndex;
                    // Both indexes are inclusive, so a range from 5 to 9 holds 5 values.
                    int lCopyLength = 1 + res.StopIndex - res.StartIndex;
                    // deviation was derived by the fortran code which is always in meter
                    var lSegDev = new ArraySegment<float>(res.Deviation, lCopyOffset, lCopyLength);
                    // The segment shares the deviation array, so leave-outs are marked directly in
                    // res.Deviation.
                    Utils.MarkLeaveOutsForAnalysis2(lFile, lSegDev, sec.StartIndex + res.StartIndex, lfSELen);
                    // save deviation, assume meters
                    lResult.DeviationCropped.SetValues(lSegDev, eUnit.Meters);

                    // Setup deviation segment analyzer
                    var defectFinder = new DefectFinder2();
                    // Set defectFinder.Data to a copy of deviation with missing values
                    defectFinder.Data = lSegDev.ToArray();
                    // Leave-out values are NaN and must not count as defects.
                    defectFinder.ExcludeNaN = true;
                    // Only need to find the first & last point above/below threshold.
                    defectFinder.FindPeak = true;
                    defectFinder.Method = DefectFinder2.DefectFinderMethod.AbsoluteValue;
                    // The offset makes the segment indexes line up with the deviation array
                    // instead of the cropped segment.
                    defectFinder.OffsetIndex = (res.StartIndex);
                    // Use the threshold converted to meter
                    defectFinder.Threshold = analysis.DeviationThreshold.GetValue(eUnit.Meters);
                    foreach (SegmentStats seg in defectFinder.Find())
                    {
                        seg.Value.InitializeUnits(eUnit.Meters, eUnit.Inches, eUnit.Millimeters);
                        seg.Value.SetUnitSystem(analysis.UsingMetric);
                        lResult.DeviationSegments.Add(seg);
                    }

                    // Calculate the percentage of deviated area
                    int deviatedLen = lResult.DeviationSegments.Sum(item => item.StopIndex.GetValue() - item.StartIndex.GetValue());
                    // The denominator is stop minus start, which is never zero, because Filter
                    // returns failure whenever stop is not greater than start. For example, 20
                    // deviated samples over 5..205 gives 100 × 20 / 200 = 10 %.
                    lResult.DeviationPercent.SetValue((float)(100 * deviatedLen) / (res.StopIndex - res.StartIndex));

                    // Add to the analysis
                    analysis.Results.Add(lSelection.Key, lResult);
                }
                else
                {
                    lbError = true;
                    break;
                }
            }

            analysis.Analyzed = !lbError;
            if (analysis.Analyzed)
            {
                // The selected result key is kept when it still has a result; otherwise it falls
                // back to the first selection.
                if (analysis.SelectedProfiles.Count > 0 && !analysis.Results.ContainsKey(analysis.SelectedResultsKey.GetValue()))
                {
                    analysis.SelectedResultsKey.SetValue(analysis.SelectedProfiles[0].Key);
                }
            }

            return analysis.Analyzed;
        }

        #endregion IAnalyzer Implementation
    }
}
