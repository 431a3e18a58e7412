/*
 * Runs a profilograph analysis over every selected profile and stores one Result per profile in
 * the analysis. Analyze first builds segment locations from the basis selection, which also sets
 * CroppedSegmentIndexes; this must happen before any profile is filtered, because each Filter
 * reads those indexes to split its trace into lots. Each profile is then optionally
 * wavelength-filtered, passed through the native trace and statistics, and added to the results.
 * The first failure stops the loop and leaves the analysis marked unanalyzed. The two fields hold
 * the analysis and the file map for the length of one Analyze call.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using LORDATIX.Profiles;

namespace ZaldaTix.Common.Analyses.PG
{
    /// <summary>
    /// Used by AnalysisManager to run a profilograph analysis
    /// </summary>
    public class Analyzer
    {
        private Analysis _analysis;
        private IReadOnlyDictionary<string, DataFile> _files;
        public ReadOnlyCollection<int> CroppedSegmentIndexes { get; private set; }

        /// <summary>
        /// Returns the final Analyzed flag. The flag and the results are reset first, so a failed
        /// run, or one that builds no segment locations, leaves an empty, unanalyzed analysis.
        /// </summary>
        public bool Analyze(Analysis analysis, IReadOnlyDictionary<string, DataFile> files, bool abUsingMileposts)
        {
            _analysis = analysis;
            _files = files;

            _analysis.Analyzed = false;
            _analysis.Results.Clear();

            // If zero segment locations are created, the analysis fails
            var expansion = _analysis.SelectedProfiles.BasisSelection.Expand(_files);
            // The basis expansion is reused below: its section start index offsets every lot's
            // start and stop index in each profile's Result.
            if (CreateSegmentLocations(expansion, abUsingMileposts).Length != 0)
            {
                bool success = false;
                // Built once from the analysis settings and shared by every profile.
                NativeMethods.FortranDefectTemplate defectTemplate = CreateDefectTemplate();

                // Profiles are sorted before the loop, so the first entry, used below as the
                // scallops selection, is the first profile in sorted order.
                _analysis.SelectedProfiles.Sort(_files);
                foreach (var profile in _analysis.SelectedProfiles)
                {
                    // With no selected profiles the loop never runs, success stays false, and the
                    // analysis is left unanalyzed.
                    success = AnalyzeProfile(profile, defectTemplate, expansion.Section.StartIndex);
                    if (!success)
                    {
                        break;
                    }
                }
                _analysis.Analyzed = success;

                if (_analysis.Analyzed)
                {
                    // This branch is only reached when at least one profile succeeded, so index 0
                    // exists.
                    _analysis.ScallopsSelectionKey.SetValue(_analysis.SelectedProfiles[0].Key);
                    _analysis.CroppedSegmentIndexes = CroppedSegmentIndexes;
                }
                else
                {
                    // seems redundant, but this covers the situation where analysis was
                    // re-run and failed, to ensure the outputs are stale
                    _analysis.CroppedSegmentIndexes = new ReadOnlyCollection<int>(Array.Empty<int>());
                }
            }
            return _analysis.Analyzed;
        }

        /// <summary>
        /// Returns false if either the wavelength filter or the profilograph filter fails. On
        /// success, the profile's Result is added to the analysis under the selection key.
        /// </summary>
        private bool AnalyzeProfile(SelectedProfile aSelection, NativeMethods.FortranDefectTemplate aDefectTemplate, int aBasisStartIndex)
        {
            int startIndex = 0;
            int stopIndex = 0;
            float sampleInterval;
            float[] input;
            bool abFailed = false;

            var expansion = aSelection.Expand(_files);

            // Elevations are read in meters for the profile and section named by the selection.
            input = expansion.File.GetElevationArray(aSelection.ProfileKey.GetValue(), aSelection.SectionKey.GetValue(), LORDATIX.Units.eUnit.Meters);
            sampleInterval = expansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters);

            // With no wavelength filter, the whole array is analyzed: indexes 0 to Length - 1.
            if (aSelection.WavelengthFilterInputs.FilterType.GetValue() == eWavelengthFilterType.None)
            {
                // All or Basic Wavelength Filter = no filter
                startIndex = 0;
                stopIndex = input.Length - 1;
            }
            else
            {
                // On success, the filtered uncropped values and their valid start and stop indexes
                // replace the raw elevations as input to the profilograph.
                var results = new Filters.WavelengthFilter(aSelection.WavelengthFilterInputs)
                {
                    OutputType = Filters.eFilterOutputType.Elevation
                }.RunFilter(sampleInterval, ref input);

                if (results.Success)
                {
                    input = results.UncroppedValues.GetValues();
                    startIndex = results.UncroppedStartIndex.GetValue();
                    stopIndex = results.UncroppedStopIndex.GetValue();
                }
                else
                {
                    abFailed = true;
                }
            }

            if (!abFailed)
            {
                var filter = new Filter();

                filter.DefectTemplate = aDefectTemplate;
                // Reads the indexes set by CreateSegmentLocations during Analyze; the filter
                // splits the trace into lots at these indexes.
                filter.CroppedSegmentIndexes = CroppedSegmentIndexes;
                filter.SampleInterval = sampleInterval;
                // Added to every lot's start and stop index after the native statistics run.
                filter.StartLocationIndex = aBasisStartIndex;
                // These are the analysis's own offsets in meters. Filter keeps them because its
                // profilograph type defaults to Custom; the fixed wheel types would replace them.
                filter.WheelOffsets = _analysis.WheelOffsets.GetValues(LORDATIX.Units.eUnit.Meters);

                var results = new Result();
                // Sets the trace's unit system before the filter fills the trace.
                results.SetUnitSystem(_analysis.UsingMetric);

                if (filter.RunFilter(input, startIndex, stopIndex, results))
                {
                    // Truncate to 2 decimal values for flexible report generation.
                    foreach (var stat in results.DefectStats)
                    {
                        stat.Height.NumberDecimalDigits = 2;
                    }

                    // Repeated after filtering because SetUnitSystem also updates each lot
                    // statistic, and RunFilter is what adds the lots.
                    results.SetUnitSystem(_analysis.UsingMetric);
                    _analysis.Results.Add(aSelection.Key, results);
                }
                else
                {
                    abFailed = true;
                }
            }
            return !abFailed;
        }

        /// <summary>
        /// Converts the analysis settings into the units the native statistics take: blanking band,
        /// scallop height and rounding in millimeters, scallop width in meters. The two bump values
        /// are fixed constants, not analysis settings.
        /// </summary>
        private NativeMethods.FortranDefectTemplate CreateDefectTemplate()
        {
            NativeMethods.FortranDefectTemplate defectTemplate;

            defectTemplate.BlankingBand = _analysis.BlankingBand.GetValue(LORDATIX.Units.eUnit.Millimeters);
            defectTemplate.BumpChordLength = 7.62F;
            defectTemplate.BumpCutoffHeight = 10.16F;
            defectTemplate.MinScallopHeight = _analysis.MinScallopHeight.GetValue(LORDATIX.Units.eUnit.Millimeters);
            defectTemplate.MinScallopWidth = _analysis.MinScallopWidth.GetValue(LORDATIX.Units.eUnit.Meters);
            defectTemplate.ScallopRounding = _analysis.ScallopRoundingIncrement.GetValue(LORDATIX.Units.eUnit.Millimeters);

            return defectTemplate;
        }

        /// <summary>
        /// Returns an empty array if the segment spacing/length specified in the analysis
        /// would result in creating zero segment locations in the analysis File, else the result
        /// is an array of n evenly spaced segment locations, where n is equal to the total length
        /// of the analysis File in meters divided by the analysis segment spacing
        /// </summary>
        private double[] CreateSegmentLocations(ExpandedSelection aExpansion, bool aUsingMileposts)
        {
            double fileLength;
            double[] locations;

            try
            {
                // Section length in meters: the distance at the section's stop index minus the
                // distance at its start index.
                fileLength = aExpansion.File.Distance.GetValue(aExpansion.Section.StopIndex, LORDATIX.Units.eUnit.Meters) - aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, LORDATIX.Units.eUnit.Meters);
                // Number of whole segments that fit. Example: 1003 m with 100 m segments gives
                // floor(10.03) = 10 locations, at 100, 200, and so on up to 1000 m past the start;
                // a partial last segment gets no location.
                fileLength = Math.Floor(fileLength / _analysis.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters));

                // A negative count throws here, for example when the stop distance is below the
                // start distance: -250 m / 100 m floors to -3. The catch then returns an empty
                // array.
                locations = new double[(int)Math.Round(fileLength)];

                var segmentLength = _analysis.SegmentLength.GetValue(LORDATIX.Units.eUnit.Meters);
                // With mileposts, locations step away from the start milepost in the direction the
                // profiler travelled; with distance, they always step upward from the start
                // distance.
                if (aUsingMileposts)
                {
                    for (int i = 1; i <= locations.Length; i++)
                    {
                        locations[i - 1] = aExpansion.File.Mileposts.GetValue(aExpansion.Section.StartIndex, LORDATIX.Units.eUnit.Meters);
                        if (aExpansion.File.ProfilerDirection == eDirectionOfTravel.Forward)
                        {
                            locations[i - 1] += i * segmentLength;
                        }
                        else
                        {
                            locations[i - 1] -= i * segmentLength;
                        }
                    }
                }
                else
                {
                    for (int i = 1; i <= locations.Length; i++)
                    {
                        locations[i - 1] = aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, LORDATIX.Units.eUnit.Meters);
                        locations[i - 1] += i * segmentLength;
                    }
                }

                // The same reference point the locations were stepped from, so each difference
                // below is a whole multiple of the segment length.
                double initialLocation;
                if (aUsingMileposts)
                {
                    initialLocation = aExpansion.File.Mileposts.GetValue(aExpansion.Section.StartIndex, LORDATIX.Units.eUnit.Meters);
                }
                else
                {
                    initialLocation = aExpansion.File.Distance.GetValue(aExpansion.Section.StartIndex, LORDATIX.Units.eUnit.Meters);
                }

                var croppedPosList = new List<int>(locations.Length);
                var sampleInterval = aExpansion.File.SampleInterval.GetValue(LORDATIX.Units.eUnit.Meters);
                var numDataPoints = aExpansion.File.NumPoints.GetValue();

                for (int i = 0; i < locations.Length; i++)
                {
                    // Converts each location to a sample offset from the section start, in either
                    // direction of travel. Example: 100 m at 0.25 m spacing gives 400. Offsets past
                    // the last data point are dropped, so this list can be shorter than locations.
                    int pos = (int)Math.Round(Math.Abs(locations[i] - initialLocation) / sampleInterval);
                    if ((pos >= 0) && (pos + aExpansion.Section.StartIndex < numDataPoints))
                    {
                        croppedPosList.Add(pos);
                    }
                }
                // Set only when every step above succeeds; after an exception the property keeps
                // any value from an earlier call.
                CroppedSegmentIndexes = new ReadOnlyCollection<int>(croppedPosList);
            }
            catch
            {
                // Any exception in the steps above becomes an empty array, which Analyze treats as
                // a failed analysis.
                locations = Array.Empty<double>();
            }
            return locations;
        }
    }
}
