using System;
using System.Linq;
using Microsoft.Extensions.Logging;
using LORDATIX.Units;

namespace ZaldaTix.Common.Analyses.RQ
{
    public class FilterContinuous
    {
        private readonly Microsoft.Extensions.Logging.ILogger<FilterContinuous> _logger;

        private float mfSampleInterval;

        private float mfSegmentLength;

        /// <summary>
        /// Boolean to determine whether or not to use the 250MM filter
        /// </summary>
        private eLORDATIXYesNo miUse250Filter;

        /// <summary>
        /// When there are multiple segments that are analyzed this offsets the index number by the length of analysis
        /// </summary>
        /// <remarks>
        /// If this is a User Defined or Best 50m Selection, LocationOffset will be equal to the start of the cropped segment</remarks>
        public int LocationOffset { get; set; }

        public RideQualityIndex RQIndex { get; set; }

        public float SampleInterval
        {
            set { mfSampleInterval = value; }
        }

        public float SegmentLength
        {
            set { mfSegmentLength = value; }
        }

        public bool Use250Filter
        {
            set
            {
                if (value)
                {
                    miUse250Filter = eLORDATIXYesNo.eLORDATIXYes;
                }
                else
                {
                    miUse250Filter = eLORDATIXYesNo.eLORDATIXNo;
                }
            }
        }

        public float Threshold { get; set; }

        public FilterContinuous()
        {
            // The logger comes from the shared instrumentation factory, so construction needs that
            // factory to be initialized first.
            this._logger = Instrumentation.LoggerFactory.CreateLogger<FilterContinuous>();
        }

        public ResultsContinuous RunFilter(float[] afProfile, int[] aiExclusionFlags)
        {
            // Number analyzed
            float[] lfOutputs;
            bool lbSuccess = false;

            // Returned from Ride Quality
            ResultsContinuous lResults;
            FortranEvent lEvent = new FortranEvent();

            lResults = new ResultsContinuous(RQIndex);

            try
            {
                lfOutputs = new float[afProfile.Length];
                if (NativeMethods.ridecon_dlldrv(
                    miUse250Filter,         // 1=250 MM Filter On 0= Off
                    mfSampleInterval,       // Sample Interval for profile data
                    mfSegmentLength,        // User defined segment length
                    RQIndex,                // Analysis Type ConcIndex = 100, FDVBI =101, RN = 102   
                    afProfile.Length,       // Length of input data
                    afProfile,              // Input profile
                    lfOutputs,          // Output array
                    ref lEvent) == 1)
                {
                    lResults.UncroppedStartIndex.SetValue(LocationOffset);
                    // GetUpperBound(0) is Length - 1, so the stop index is inclusive.
                    lResults.UncroppedStopIndex.SetValue(LocationOffset + afProfile.GetUpperBound(0));
                    lResults.OutputCropped.SetValues(lfOutputs, eUnit.MillimeterPerMeter);

                    if (miUse250Filter == eLORDATIXYesNo.eLORDATIXYes)
                    {
                        // Ignore the last 1/4m of the profile in the results.
                        // setting this value to 1 will result in an LPV of 0.
                        for (int lI = aiExclusionFlags.Length - 1; lI >= aiExclusionFlags.Length - Convert.ToInt32(.25 / mfSampleInterval); lI--)
                        {
                            // This single-profile overload changes the caller's exclusion array in
                            // place.
                            aiExclusionFlags[lI] = 1;
                        }
                    }

                    // Set the Lane exclusion flags
                    lResults.LeaveOutStatusCropped.SetValues(aiExclusionFlags);
                    lbSuccess = true;
                }
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, this._logger);
            }

            if (lbSuccess)
            {
                return lResults;
            }
            else
            {
                // null means the native call failed or threw, and callers have to check for it.
                return null;
            }
        }

        public ResultsContinuous RunFilter(float[] afProfile1, float[] afProfile2, int[] aiExclusionFlags)
        {
            // Number of observations
            float[] lfOutputs;

            // Inputs and Outputs for Ride Quality
            FortranEvent lEvent = new FortranEvent();

            ResultsContinuous lResults; // returned from Ride Quality
            bool lbSuccess = false;
            int[] lLeaveOutStatuses;

            lResults = new ResultsContinuous(RQIndex);

            // to save memory we can edit the aiExclusionFlags which is not returned by the calling
            // method to create all zeroes, but instead we create a new array
            lLeaveOutStatuses = new int[aiExclusionFlags.Length];

            try
            {
                // The output array is sized from the exclusion flags and not from the profiles, so
                // the flags, profile 1 and profile 2 must all be the same length.
                lfOutputs = new float[aiExclusionFlags.Length];
                if (NativeMethods.ridecon2chan_dlldrv(
                    miUse250Filter,     // 1=250 MM Filter On 0= Off
                    RQIndex,            // Ride Quality Index
                    afProfile1.Length,  // Number of Analyzed Observations
                    afProfile1,         // Profile 1
                    afProfile2,         // Profile Two
                    mfSampleInterval,   // Sample Interval for profile data
                    mfSegmentLength,    // User defined segment length
                    lfOutputs,          // Output array
                    ref lEvent)         // Return created at beginning of this method
                    == 1)
                {
                    // we dont want to modify the collection passed in, it may be used for other analysis
                    System.Array.Copy(aiExclusionFlags, lLeaveOutStatuses, aiExclusionFlags.Length);

                    // Set exclusion flags for the last 1/4m
                    if (miUse250Filter == eLORDATIXYesNo.eLORDATIXYes)
                    {
                        // Ignore the last 1/4m of the profile in the results.
                        // setting this value to 1 will result in an LPV of 0.
                        for (int lI = aiExclusionFlags.Length - 1; lI >= aiExclusionFlags.Length - Convert.ToInt32(.25 / mfSampleInterval); lI--)
                        {
                            lLeaveOutStatuses[lI] = 1;
                        }
                    }

                    lResults.LeaveOutStatusCropped.SetValues(lLeaveOutStatuses);
                    lResults.UncroppedStartIndex.SetValue(LocationOffset);
                    lResults.UncroppedStopIndex.SetValue(LocationOffset + lLeaveOutStatuses.Length - 1);

                    if (RQIndex == RideQualityIndex.TwoProfileRN || RQIndex == RideQualityIndex.RN)
                    {
                        // A ride number is unitless; the engine gives the other indexes in m/km.
                        lResults.OutputCropped.SetValues(lfOutputs);
                    }
                    else
                    {
                        lResults.OutputCropped.SetValues(lfOutputs, eUnit.MillimeterPerMeter);
                    }

                    lbSuccess = true;
                }
            }
            catch (Exception ex)
            {
                Instrumentation.AddException(ex, this._logger);
            }

            if (lbSuccess)
            {
                return lResults;
            }
            else
            {
                return null;
            }
        }
    }
}
