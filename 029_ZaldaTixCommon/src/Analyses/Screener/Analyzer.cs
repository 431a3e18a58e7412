/*
 * Runs the screener checks over the files that have selected profiles and fills the Analysis
 * object's FileResults and ProfileResults. Analyze clears both lists, handles each distinct file
 * once, and produces one FileResult for the sample interval plus one ProfileResult per profile in
 * that file. Each ProfileResult is built from the same feet-based elevation slice of the file's
 * total section. That slice is passed through native filter calls, wavelength filters, a
 * straightedge deviation scan, spike detection and two IRI-based roughness analyzers. Failures and
 * exceptions do not propagate; they become result objects flagged unsuccessful or with an
 * Undefined value.
 */
using Microsoft.Extensions.Logging;
using ZaldaTix.Common.Analyses.RQ;
using ZaldaTix.Common.Analyses.RSE;
using ZaldaTix.Common.Filters;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using LORDATIX.Profiles;
using LORDATIX.Units;
using Single = System.Single;

namespace ZaldaTix.Common.Analyses.Screener
{
    public class Analyzer : IAnalyzer
    {
        private readonly ILogger<Analyzer> _logger;

        /// <summary>
        /// The logger comes from the shared Instrumentation factory, so an Analyzer can be built
        /// with no arguments before each run.
        /// </summary>
        public Analyzer()
        {
            _logger = Instrumentation.LoggerFactory.CreateLogger<Analyzer>();
        }

        /// <summary>
        /// Results are rebuilt from scratch on every call. The section key of each SelectedProfile
        /// is not read; every profile is analysed over its file's total section. A missing file key
        /// makes the files indexer decide what happens.
        /// </summary>
        public void Analyze(Analysis analysis, DataFileCollection files)
        {
            // Clearing first keeps stale results from surviving when the selection has shrunk
            // since the last run.
            analysis.FileResults.Clear();
            analysis.ProfileResults.Clear();

            // HashSet.Add returns false for a key already seen. With two selected profiles from
            // file A and one from file B, the loop does the work for A and B once each.
            var analyzedFileKeys = new HashSet<object>();
            foreach (var selectedProfile in analysis.SelectedProfiles)
            {
                if (!analyzedFileKeys.Add(selectedProfile.FileKey.GetValue()))
                {
                    continue;
                }
                var file = files[selectedProfile.FileKey.GetValue()];

                // The total section fixes the index range (StartIndex to StopIndex) that every
                // profile check in this file reads.
                Section section = file.Sections.TotalSection;

                var fileResult = AnalyzeFile(file);
                analysis.FileResults.Add(fileResult);

                // Every profile in the file is analysed, not only the selected profile; each file
                // is analysed once however many of its profiles are selected.
                foreach (Profile profile in file.Profiles)
                {
                    ProfileResult result = AnalyzeProfile(file, profile, section);
                    analysis.ProfileResults.Add(result);
                }
            }

            // This runs after all results are added, so the unit handling in SetUnitSystem covers
            // the new results.
            analysis.SetUnitSystem(analysis.UnitInfo);
        }

        /// <summary>
        /// Only the sample interval is checked at file level. It is read in feet, the unit the 0.2
        /// limit in AnalyzeSampleInterval is written for.
        /// </summary>
        private FileResult AnalyzeFile(DataFile file)
        {
            var fileResult = new FileResult(file.Key.GetValue());

            float sampleInterval = file.SampleInterval.GetValue(eUnit.Feet);
            SampleIntervalResult sampleIntervalResult = AnalyzeSampleInterval(sampleInterval);
            fileResult.SampleIntervalResult = sampleIntervalResult;

            return fileResult;
        }

        /// <summary>
        /// The order of the checks is free, since each one reads the same elevation slice and
        /// writes a separate property of the result. The spike step is the exception: it must
        /// adjust indices after filtering.
        /// </summary>
        private ProfileResult AnalyzeProfile(DataFile file, Profile profile, Section section)
        {
            var profileResult = new ProfileResult(file.Key.GetValue(), profile.Key, section.Key);

            // Grab elevations converted to Feet
            float sampleInterval = file.SampleInterval.GetValue(eUnit.Feet);
            // Both the elevations and the interval are in feet, so the fixed thresholds in the
            // checks below (0.003, -0.005, 0.005) are compared in feet.
            float[] elevation = profile.Elevation.GetValues(section.StartIndex, section.StopIndex, eUnit.Feet);

            LowPassFilterResult lowPassFilterResult = AnalyzeLowPassFilter(elevation, sampleInterval);
            profileResult.LowPassFilterResult = lowPassFilterResult;

            HighPassFilterResult highPassFilterResult = AnalyzeHighPassFilter(elevation, sampleInterval);
            profileResult.HighPassFilterResult = highPassFilterResult;

            SkewedPsdResult skewedPsdResult = AnalyzeSkewedPsd(elevation, sampleInterval);
            profileResult.SkewedPsdResult = skewedPsdResult;

            // A new straightedge filter object is created for each profile, with 3 as its
            // constructor argument.
            var filterRse = new RSE.Filter(3f);
            StraightedgeResult straightedgeResult = AnalyzeStraightedge(filterRse, elevation, sampleInterval);
            profileResult.StraightedgeResult = straightedgeResult;

            SpikeResult spikeResult = AnalyzeSpikes(elevation, sampleInterval);
            // Convert to profile indices
            if (spikeResult.Success)
            {
                // The elevation array starts at section.StartIndex. Adding that start makes the
                // filter's indices point into the whole profile: a section starting at 500 with
                // UncroppedStartIndex 12 gives AbsoluteStartIndex 512. These are set only on
                // success, because on failure the filter result may carry no meaningful indices.
                spikeResult.FilteredProfile.AbsoluteStartIndex = section.StartIndex + spikeResult.FilteredProfile.UncroppedStartIndex.GetValue();
                spikeResult.FilteredProfile.AbsoluteStopIndex = section.StartIndex + spikeResult.FilteredProfile.UncroppedStopIndex.GetValue();
            }
            profileResult.SpikeResult = spikeResult;

            // 25 * 12 * 0.0254f evaluates to 7.62, which becomes the base length of the
            // high-roughness analyzer.
            HighRoughnessAnalyzer highRoughnessAnalyzer = new HighRoughnessAnalyzer(25 * 12 * 0.0254f);
            HighRoughnessResult highRoughnessResult = highRoughnessAnalyzer.Analyze(file, section, elevation);
            profileResult.HighRoughnessResult = highRoughnessResult;

            // The low-roughness analyzer takes a fixed base length and a fixed threshold here, not
            // the per-profile threshold that the high-roughness analyzer derives.
            LowRoughnessAnalyzer lowRoughnessAnalyzer = new LowRoughnessAnalyzer(160.9344f, 0.0001578283f);
            LowRoughnessResult lowRoughnessResult = lowRoughnessAnalyzer.Analyze(file, section, elevation);
            profileResult.LowRoughnessResult = lowRoughnessResult;

            return profileResult;
        }

        /// <summary>
        /// The native routine reports success as return code 1. Any other code, or an exception,
        /// gives a result with Success false and Severity Undefined, even if the out parameter was
        /// written.
        /// </summary>
        public LowPassFilterResult AnalyzeLowPassFilter(float[] elevation, float sampleInterval)
        {
            // Output variables
            LowPassFilterSeverity errorSeverity = LowPassFilterSeverity.Undefined;
            float cutoffWavelength = 0;

            // Starting at 0 ensures that an exception thrown before the call returns still yields
            // the failure branch below.
            int resultCode=0; 

            try
            {
                FortranEvent evt = new FortranEvent();
                // The array length is passed separately because the native side receives only a
                // pointer. It must match elevation.Length.
                resultCode = NativeMethods.TGF_LPF_dlldrv(elevation.Length, elevation, sampleInterval, out errorSeverity, out cutoffWavelength, ref evt);
            }
            catch (Exception ex)
            {
                // The exception is logged and swallowed, so one failing native call does not stop
                // the other checks for the profile.
                Instrumentation.AddException(ex, _logger);
            }

            // Success
            LowPassFilterResult result;
            if (resultCode == 1)
            { 
                result = new LowPassFilterResult(true, errorSeverity); 
            }
            else
            {
                result = new LowPassFilterResult(false, LowPassFilterSeverity.Undefined);
            }

            return result;
        }

        /// <summary>
        /// This follows the same pattern as AnalyzeLowPassFilter: return code 1 means success, and
        /// anything else or an exception gives Success false with Undefined severity.
        /// </summary>
        public HighPassFilterResult AnalyzeHighPassFilter(float[] elevation, float sampleInterval)
        {
            HighPassFilterSeverity errorSeverity = HighPassFilterSeverity.Undefined;
            float cutOffWavelength = 0;

            int resultCode = 0;

            try
            {
                FortranEvent evt = new FortranEvent();
                resultCode = NativeMethods.TGF_HPF_dlldrv(elevation.Length, elevation, sampleInterval, out errorSeverity, out cutOffWavelength, ref evt);
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, _logger);
            }

            // Success
            HighPassFilterResult result;

            if (resultCode == 1)
            {
                result = new HighPassFilterResult(true, errorSeverity);
            }
            else
            {
                result = new HighPassFilterResult(false, HighPassFilterSeverity.Undefined);
            }

            return result;
        }

        /// <summary>
        /// The test is strict: an interval of exactly 0.2 counts as acceptable and 0.25 counts as
        /// too large. The caller passes the interval in feet.
        /// </summary>
        public SampleIntervalResult AnalyzeSampleInterval(float sampleInterval)
        {
            return new SampleIntervalResult(sampleInterval > 0.2f);
        }

        /// <summary>
        /// The result is successful only when the native skew routine returns 1. Otherwise the type
        /// is forced to Undefined, whatever the out parameter held.
        /// </summary>
        public SkewedPsdResult AnalyzeSkewedPsd(float[] elevation, float sampleInterval)
        {
            SkewedPsdType skewedPsdType = SkewedPsdType.Undefined;
            int resultCode = 0;

            try
            {
                FortranEvent evt = new FortranEvent();
                resultCode = NativeMethods.TGF_SKW_dlldrv(elevation.Length, elevation, sampleInterval, out skewedPsdType, ref evt);
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, _logger);
            }

            // Success
            SkewedPsdResult result;

            if (resultCode == 1)
            {
                result = new SkewedPsdResult(true, skewedPsdType);
            }
            else
            {
                result = new SkewedPsdResult(false, SkewedPsdType.Undefined);
            }

            return result;
        }

        /// <summary>
        /// Spikes are found by running an anti-smoothing wavelength filter and then marking runs of
        /// filtered values above a fixed height. The filter result is stored in the SpikeResult so
        /// its index range can be mapped back to the profile.
        /// </summary>
        public SpikeResult AnalyzeSpikes(float[] elevation,float sampleInterval)
        {
            var filterSettings = new WavelengthFilterInputs();
            filterSettings.Apply250Filter.SetValue(false);
            filterSettings.FilterType.SetValue(eWavelengthFilterType.AntiSmoothing);

            float minimumThreshold = 0;
            var filter = new WavelengthFilter(filterSettings);

            // The cutoff grows with coarse sampling but never falls below 0.3. An interval of 0.05
            // gives max(0.3, 0.25) = 0.3, and an interval of 0.1 gives 0.5.
            filter.ShortWavelengthCutoff = Math.Max(0.3f, 5 * sampleInterval);
            eUnit thresholdUnit = eUnit.Feet;
            // This spike height is in feet, matching thresholdUnit and the feet-based elevations.
            minimumThreshold = 0.005f;

            SpikeResult result;

            WavelengthFilterResults filterResult = filter.RunFilter(sampleInterval, ref elevation);
            if (filterResult.Success)
            {
                Collection<Segment2> spikes = FindSpikes(filterResult, minimumThreshold);
                result = new SpikeResult(true, new ReadOnlyCollection<Segment2>(spikes), filterResult, minimumThreshold, thresholdUnit);
            }
            else
            { 
                // On failure the spike list is empty and the threshold and unit are zeroed, but
                // the filter result is still kept.
                result = new SpikeResult(false, Array.Empty<Segment2>(), filterResult, 0, default(eUnit));
            }

            return result;
        }

        /// <summary>
        /// Find Spike issues in the profile
        /// </summary>
        public Collection<Segment2> FindSpikes(WavelengthFilterResults filterResult, float threshold)
        {
            // Runs are found in the cropped filtered values, so segment indices are relative to
            // the cropped array, not to the section or the profile.
            Segment2 alert;

            var alerts = new System.Collections.ObjectModel.Collection<Segment2>();
            float[] spikes = filterResult.CroppedValues.GetValues();
            (int, int) alertLocation = (-1, -1);
            // maxIndex clamps the widened segment end. For an empty array it is -1, but no run can
            // exist then, so no segment is built.
            int maxIndex = spikes.Length -1;

            for (int spikeIndex = 0; spikeIndex < spikes.Length; spikeIndex++)
            {

                // Only values strictly above the threshold start or extend a run. Negative
                // excursions of any size are never flagged here.
                if (spikes[spikeIndex] > threshold)
                {
                    if (alertLocation.Item1 == -1)
                    {
                        alertLocation = (spikeIndex, spikeIndex);
                    }
                    else
                    {
                        alertLocation.Item2++;
                    }
                }
                else if (alertLocation.Item1 != -1)
                {
                    // Each run is widened by one sample on both sides and clamped to the array.
                    // With values [0, 0.01, 0.02, 0, 0] and threshold 0.005, run (1, 2) becomes
                    // segment (0, 3).
                    alert = new Segment2(Math.Max(0, alertLocation.Item1 - 1), Math.Min(maxIndex, alertLocation.Item2 + 1));
                    alerts.Add(alert);
                    alertLocation = (-1, -1);
                }
            }

            // Handle case where spike goes all the way to the end of the profile
            if (alertLocation.Item1 != -1)
            {
                // A run still open after the loop reaches the last sample and is closed here, so a
                // spike at the array end is not lost.
                alert = new Segment2(Math.Max(0, alertLocation.Item1 - 1), Math.Min(maxIndex, alertLocation.Item2 + 1));
                alerts.Add(alert);
            }

            return alerts;
        }

        /// <summary>
        /// The profile is low-pass filtered, passed to the supplied straightedge filter, and then
        /// scanned for runs of deviation above 0.003 or below -0.005. High runs are added before
        /// low runs, so the list is grouped by type and not ordered by position.
        /// </summary>
        public StraightedgeResult AnalyzeStraightedge(RSE.Filter analyzer, float[] elevation, float sampleInterval)
        {
            List<StraightedgeDeviation> deviations = new List<StraightedgeDeviation>();

            // Filter profile
            WavelengthFilterInputs filterSettings = new WavelengthFilterInputs();
            filterSettings.Apply250Filter.SetValue(false);
            // A Butterworth low-pass is applied with its short cutoff set to 1.97 and the 250
            // filter off before the deviation analysis.
            filterSettings.LPShortCutoff.SetValue(1.97f);
            filterSettings.FilterType.SetValue(eWavelengthFilterType.Butterworth3Lowpass);

            WavelengthFilter filter = new WavelengthFilter(filterSettings);
            WavelengthFilterResults filterResult = filter.RunFilter(sampleInterval, ref elevation);

            StraightedgeResult result;
            if (filterResult.Success)
            {
                // The uncropped filtered values are passed here, so deviation indices follow the
                // full filtered array, not the cropped one.
                DeviationResult deviation = analyzer.Analyze(sampleInterval, filterResult.UncroppedValues.GetValues());
                if (deviation.Success)
                {
                    // Find high response
                    const float HighDeviationThreshold = 0.003F;
                    Collection<StraightedgeDeviation> highResponses = FindHighStraightedgeResponse(deviation, HighDeviationThreshold);
                    deviations.AddRange(highResponses);

                    // Find low response
                    const float LowDeviationThreshold = -0.005F;
                    Collection<StraightedgeDeviation> lowResponses = FindLowStraightedgeResponse(deviation, LowDeviationThreshold);
                    deviations.AddRange(lowResponses);

                    // The result can succeed with an empty list when no deviation crosses either
                    // threshold.
                    result = new StraightedgeResult(true, deviations);
                }
                else
                {
                    result = new StraightedgeResult(false, Array.Empty<StraightedgeDeviation>());
                }
            }
            else
            {
                result = new StraightedgeResult(false, Array.Empty<StraightedgeDeviation>());
            }

            return result;
        }

        /// <summary>
        /// Unlike FindSpikes, runs are not widened: each segment covers exactly the consecutive
        /// indices below the threshold.
        /// </summary>
        public Collection<StraightedgeDeviation> FindLowStraightedgeResponse(DeviationResult profileDeviation, float threshold)
        {
            var culprits = new Collection<StraightedgeDeviation>();
            StraightedgeDeviation alert;

            var (alertStart, alertEnd) = (-1, -1);
            // The scan covers StartIndex to StopIndex inclusive of the deviation array. If
            // StartIndex exceeds StopIndex, the result is empty.
            for (int deviationIndex = profileDeviation.StartIndex; deviationIndex <= profileDeviation.StopIndex; deviationIndex++)
            {

                // The comparison is strict. With threshold -0.005 and deviations -0.006, -0.007
                // and -0.004 at indices 10 to 12, one segment (10, 11) is produced.
                if (profileDeviation.Deviation[deviationIndex] < threshold)
                {
                    if (alertStart == -1)
                    {
                        (alertStart, alertEnd) = (deviationIndex, deviationIndex);
                    }
                    else
                    {
                        alertEnd++;
                    }

                }
                else if (alertStart != -1)
                {
                    alert = new StraightedgeDeviation(alertStart, alertEnd, StraightedgeResponseType.Low);
                    culprits.Add(alert);
                    (alertStart, alertEnd) = (-1, -1);
                }
            }

            // Handle case where the response goes all the way to the end of the profile
            if (alertStart != -1)
            {
                alert = new StraightedgeDeviation(alertStart, alertEnd, StraightedgeResponseType.Low);
                culprits.Add(alert);
            }

            return culprits;
        }


        /// <summary>
        /// This mirrors FindLowStraightedgeResponse but flags values strictly above the threshold
        /// and tags segments as High.
        /// </summary>
        public Collection<StraightedgeDeviation> FindHighStraightedgeResponse(DeviationResult profileDeviation, float threshold)
        {
            var culprits = new Collection<StraightedgeDeviation>();
            StraightedgeDeviation alert;

            var (alertStart, alertEnd) = (-1, -1);
            for (int deviationIndex = profileDeviation.StartIndex; deviationIndex <= profileDeviation.StopIndex; deviationIndex++)
            {

                if (profileDeviation.Deviation[deviationIndex] > threshold)
                {
                    if (alertStart == -1)
                    {
                        (alertStart, alertEnd) = (deviationIndex, deviationIndex);
                    }
                    else
                    {
                        alertEnd++;
                    }

                }
                else if (alertStart != -1)
                {
                    alert = new StraightedgeDeviation(alertStart, alertEnd, StraightedgeResponseType.High);
                    culprits.Add(alert);
                    (alertStart, alertEnd) = (-1, -1);
                }
            }

            // Handle case where the response goes all the way to the end of the profile
            if (alertStart != -1)
            {
                alert = new StraightedgeDeviation(alertStart, alertEnd, StraightedgeResponseType.High);
                culprits.Add(alert);
            }

            return culprits;
        }
    }
}
