/*
 * Wraps a native two-channel must-grind routine. Its public structure fields hold the ride-quality
 * limits, options and grinder setup. Run passes these fields by reference, together with both
 * profiles and a status array.
 */
using System;
using System.Security;
using System.Security.Permissions;

namespace ZaldaTix.Common.Analyses.Grinding
{
    public sealed class MustGrindFilter
    {
        /// <summary>
        /// Fields, not properties, because they are passed by ref to the native call.
        /// </summary>
        public NativeMethods.RideQualityforGrind ShortContinuous;
        public NativeMethods.RideQualityforGrind LongContinuous;
        public NativeMethods.RideQualityforGrind FixedInterval;
        public NativeMethods.MustGrindSettingsPV4 Options;
        public NativeMethods.GrinderSetupPV4 Grinder;
        public float SampleInterval { get; set; }
        public bool Use250mmFilter { get; set; }

        /// <summary>Slots of Options.GrindingOptions.</summary>
        public enum eGrindingOptionIndex
        {
            AvoidDeepGrinding = 0,
            UseMinimumLength = 1,
            UseMinimumGap = 2
        }

        public MustGrindFilter()
        {
            // Three slots, one per eGrindingOptionIndex value.
            Options.GrindingOptions = new eLORDATIXYesNo[3];
        }

        ///<summary> Returns true if succeeded.</summary> 
        public bool Run(float[] leftProfile, float[] rightProfile, eGrindStatus[] grindStatus)
        {
            int MGResult;
            FortranEvent fortEvent = new FortranEvent();
            eLORDATIXYesNo use250FilterValue = Use250mmFilter ? eLORDATIXYesNo.eLORDATIXYes : eLORDATIXYesNo.eLORDATIXNo;

            try
            {
                // leftProfile.Length is the sample count for both channels, so rightProfile and
                // grindStatus need at least that many elements; an exception is logged and mapped
                // to 2, so only a native result of 1 counts as success.
                MGResult = NativeMethods.mustgrind_2chan_PV4_dlldrv(leftProfile.Length, SampleInterval, use250FilterValue, ref ShortContinuous, ref LongContinuous, ref FixedInterval, ref this.Options, ref this.Grinder, leftProfile, rightProfile, grindStatus, ref fortEvent);
            }
            catch(Exception e)
            {
                Instrumentation.AddException(e, typeof(MustGrindFilter));
                MGResult = 2;
            }

            return MGResult == 1;
        }
    }
}
