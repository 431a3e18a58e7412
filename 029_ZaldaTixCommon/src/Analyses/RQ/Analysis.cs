/*
 * Runs a ride-quality filter over one or two elevation profiles by calling native routines in
 * TGF_PV.dll, and wraps the returned statistic in a ResultsFull. The properties of FilterFull set
 * the inputs: Use250Filter and ExcludeLeaveOuts become yes/no flags, RQIndex picks the index, and
 * SampleInterval is passed through. Both RunFilter overloads return null when the native call does
 * not return 1 or when it throws; exceptions are logged, not rethrown. NativeMethods declares the
 * stdcall entry points, including continuous variants that take a base length and fill an output
 * array.
 */
using System;
using System.Runtime.InteropServices;
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.Extensions.Logging;
using ZaldaTix.Languages;
using LORDATIX.Profiles;
using LORDATIX.Properties;

namespace ZaldaTix.Common.Analyses.RQ
{
    public class FilterFull
    {
        private readonly ILogger<FilterFull> _logger;

        public bool Use250Filter { get; set; }
        public bool ExcludeLeaveOuts { get; set; }

        public float SampleInterval { get; set; }

        public RideQualityIndex RQIndex { get; set; }

        public FilterFull()
        {
            _logger = Instrumentation.LoggerFactory.CreateLogger<FilterFull>();
        }

        /// <summary>
        /// Single-profile run. A result is built only for IRI; any other RQIndex returns null, even
        /// when the native call succeeds. elevation.Length is passed as the sample count for both
        /// the elevations and the exclusion flags.
        /// </summary>
        public ResultsFull RunFilter(float[] elevation, int[] exclusionFlags)
        {
            var statistic = 0.0F;
            ResultsFull results = null;
            var fortranEvent = new FortranEvent();

            var exclusions = ExcludeLeaveOuts ? eLORDATIXYesNo.eLORDATIXYes : eLORDATIXYesNo.eLORDATIXNo;
            var filter = Use250Filter ? eLORDATIXYesNo.eLORDATIXYes : eLORDATIXYesNo.eLORDATIXNo;

            try
            {
                if (NativeMethods.ride_dlldrv(exclusions, filter, RQIndex, elevation.Length, elevation, exclusionFlags, SampleInterval, ref statistic, ref fortranEvent) == 1)
                {
                    if (RQIndex == RideQualityIndex.IRI)
                    {
                        results = new ResultsFull(RQIndex);
                        // The native statistic is stored as millimeters per meter.
                        results.Statistic.SetValue(statistic, LORDATIX.Units.eUnit.MillimeterPerMeter);
                    }
                }
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, _logger);
            }

            return results;
        }

        //
        // 2 Channel
        //
        public ResultsFull RunFilter(float[] leftElevation, float[] rightElevation, int[] exclusionFlags)
        {
            var statistic = 0.0F;
            ResultsFull results = null;
            var fortranEvent = new FortranEvent();

            var exclusions = ExcludeLeaveOuts ? eLORDATIXYesNo.eLORDATIXYes : eLORDATIXYesNo.eLORDATIXNo;
            var filter = Use250Filter ? eLORDATIXYesNo.eLORDATIXYes : eLORDATIXYesNo.eLORDATIXNo;

            try
            {
                // Only leftElevation.Length goes to the native side, as the count for both
                // channels and for the flags. On success a result is always created, but only HRI,
                // MRI, RN and TwoProfileRN set its statistic; for any other index the result comes
                // back with Statistic unset.
                if (NativeMethods.ride2chan_dlldrv(exclusions, filter, RQIndex, leftElevation.Length, leftElevation,
                    rightElevation, exclusionFlags, SampleInterval, ref statistic, ref fortranEvent) == 1)
                {
                    results = new ResultsFull(RQIndex);
                    if (RQIndex == RideQualityIndex.HRI)
                    {
                        results.Statistic.SetValue(statistic, LORDATIX.Units.eUnit.MillimeterPerMeter);
                    }
                    else if (RQIndex == RideQualityIndex.MRI)
                    {
                        results.Statistic.SetValue(statistic, LORDATIX.Units.eUnit.MillimeterPerMeter);
                    }
                    else if (RQIndex == RideQualityIndex.TwoProfileRN || RQIndex == RideQualityIndex.RN)
                    {
                        // The ride number of two profiles is dimensionless, so it is stored without
                        // a unit, matching the unit-less Statistic built in ResultsFull.
                        results.Statistic.SetValue(statistic);
                    }
                }
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, _logger);
            }

            return results;
        }
    }

    internal sealed class NativeMethods
    {
        private const string DllPath = "TGF_PV.dll";

        /// <summary>
        /// Parameter order and types must match the native export, because the arguments are passed
        /// by position.
        /// </summary>
        [DllImport(DllPath, EntryPoint = "ride_dlldrv", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int ride_dlldrv(
            [In] eLORDATIXYesNo useExclusions,
            [In] eLORDATIXYesNo use250Filter,
            [In] RideQualityIndex RQIndex,
            [In] int SizeDataArray,
            [In] float[] elevation,
            [In] int[] ExclusionFlags,
            [In] float SampleInterval,
            ref float statistic,
            ref FortranEvent FortranEvent);

        [DllImport(DllPath, EntryPoint = "ride2chan_dlldrv", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int ride2chan_dlldrv(
            [In] eLORDATIXYesNo useExclusions, 
            [In] eLORDATIXYesNo use250Filter, 
            [In] RideQualityIndex RQIndex, 
            [In] int SizeDataArray, 
            [In] float[] LeftElevation, 
            [In] float[] RightElevation, 
            [In] int[] ExclusionFlags, 
            [In] float SampleInterval, 
            ref float statistic, 
            ref FortranEvent FortranEvent);

        /// <summary>
        /// Output is marked [Out], so the caller allocates the array before the call and the native
        /// results are copied back into it.
        /// </summary>
        [DllImport(DllPath, EntryPoint = "ridecon_dlldrv", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int ridecon_dlldrv(
            [In] eLORDATIXYesNo Use250Filter, 
            [In] float SampleInterval, 
            [In] float BaseLength, 
            [In] RideQualityIndex RQIndex,
            [In] int ElevationCount, 
            [In] float[] Elevations, 
            [Out] float[] Output, 
            ref FortranEvent FortranEvent);

        /// <summary>
        /// Unlike ridecon_dlldrv, this variant takes SampleInterval and BaseLength after the
        /// elevation arrays.
        /// </summary>
        [DllImport(DllPath, EntryPoint = "ridecon2chan_dlldrv", CharSet = CharSet.Ansi, CallingConvention = CallingConvention.StdCall)]
        internal static extern int ridecon2chan_dlldrv(
            [In] eLORDATIXYesNo Use250Filter, 
            [In] RideQualityIndex RQIndex, 
            [In] int ElevationCount, 
            [In] float[] LeftElevation, 
            [In] float[] RightElevation, 
            [In] float SampleInterval, 
            [In] float BaseLength,
            [Out] float[] Output, 
            ref FortranEvent FortranEvent);
    }
}
