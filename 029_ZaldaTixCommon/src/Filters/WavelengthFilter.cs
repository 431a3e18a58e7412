/*
 * Turns a chosen set of filter settings into the conditioning structure that the native profile
 * filter reads, runs that filter over a float profile, and packages the output as
 * WavelengthFilterResults. The constructor reads the filter type, the 250 mm flag and the cutoffs
 * in metres, fixes the output type, and then fills the structure through InitializeFortran.
 * RunFilter refills the structure before every native call, so changes made to OutputType or the
 * cutoffs after construction still take effect. After the call it reads back the output start and
 * stop indices left in that same structure and uses them to crop the result.
 */
using System;
using LORDATIX.Properties;
using LORDATIX.Units;

namespace ZaldaTix.Common.Filters
{
    public class WavelengthFilter
    {
        #region Fields

        /// <summary>
        /// Kept as a field and passed by reference to the native call, because the output indices
        /// read after the call come from this same instance.
        /// </summary>
        private NativeMethods.FilterConditioning moFilterConditioning;

        /// <summary>
        /// Fixed at construction; InitializeFortran maps it to the native yes/no enum on every
        /// call.
        /// </summary>
        private readonly bool Apply250mmFilter;

        /// <summary>
        /// Both cutoffs are in metres. A filter type that uses only one cutoff leaves the other at
        /// zero, its default.
        /// </summary>
        internal float ShortWavelengthCutoff;
        internal float LongWavelengthCutoff;
        #endregion Fields

        #region Properties
        /// <summary>
        /// Returns a copy, since the structure is a value type; changing the copy does not affect
        /// the filter.
        /// </summary>
        public NativeMethods.FilterConditioning FortranStructure
        {
            get
            {
                return moFilterConditioning;
            }
        }

        internal eWavelengthFilterType FilterType { get; set; }

        public eFilterOutputType OutputType { get; set; }

        #endregion Properties

        #region Public Methods

        public WavelengthFilter(WavelengthFilterInputs aoInputs)
        {
            FilterType = aoInputs.FilterType.GetValue();
            Apply250mmFilter = aoInputs.Apply250Filter.GetValue();

            // Types not listed here (IRI, PTRN, AntiSmoothing, Detrend, None) read no cutoff, so
            // both stay at zero.
            switch (FilterType)
            {
                case eWavelengthFilterType.Butterworth4Bandpass:
                    ShortWavelengthCutoff = aoInputs.BPShortCutoff.GetValue(eUnit.Meters);
                    LongWavelengthCutoff = aoInputs.BPLongCutoff.GetValue(eUnit.Meters);
                    break;

                case eWavelengthFilterType.MovingAverageBandpass:
                    ShortWavelengthCutoff = aoInputs.MABPShortCutoff.GetValue(eUnit.Meters);
                    LongWavelengthCutoff = aoInputs.MABPLongCutoff.GetValue(eUnit.Meters);
                    break;

                case eWavelengthFilterType.Butterworth3Highpass:
                    LongWavelengthCutoff = aoInputs.HPLongCutoff.GetValue(eUnit.Meters);
                    break;

                case eWavelengthFilterType.Butterworth3Lowpass:
                    ShortWavelengthCutoff = aoInputs.LPShortCutoff.GetValue(eUnit.Meters);
                    break;

                case eWavelengthFilterType.MovingAverageHighpass:
                    LongWavelengthCutoff = aoInputs.MALongCutoff.GetValue(eUnit.Meters);
                    break;

                case eWavelengthFilterType.MovingAverageLowpass:
                    ShortWavelengthCutoff = aoInputs.MAShortCutoff.GetValue(eUnit.Meters);
                    break;
            }

            // IRI is the only type whose output is a slope; every other type, None included, is
            // set to return elevation.
            if (FilterType == eWavelengthFilterType.IRI)
            {
                OutputType = eFilterOutputType.Slope;
            }
            else
            {
                OutputType = eFilterOutputType.Elevation;
            }

            InitializeFortran();
        }


        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Only the fields named in each case are written, so SubFilterType and Velocity keep any
        /// value left from an earlier call, while PowerWeighting is reset to zero each time.
        /// </summary>
        private void InitializeFortran()
        {
            moFilterConditioning.ShortWavelengthCutoff = ShortWavelengthCutoff;
            moFilterConditioning.LongWavelengthCutoff = LongWavelengthCutoff;
            if (Apply250mmFilter)
            {
                moFilterConditioning.Apply250mmFilter = eLORDATIXYesNo.eLORDATIXYes;
            }
            else
            {
                moFilterConditioning.Apply250mmFilter = eLORDATIXYesNo.eLORDATIXNo;
            }
            moFilterConditioning.OutputType = OutputType;
            moFilterConditioning.PowerWeighting = 0;

            switch (FilterType)
            {
                case eWavelengthFilterType.AntiSmoothing:
                    moFilterConditioning.MainFilterType = eFilterMainType.AntiSmoothing;
                    break;
                case eWavelengthFilterType.Butterworth3Highpass:
                    moFilterConditioning.MainFilterType = eFilterMainType.Butterworth;
                    moFilterConditioning.SubFilterType = eFilterSubType.Highpass;
                    break;
                case eWavelengthFilterType.Butterworth3Lowpass:
                    moFilterConditioning.MainFilterType = eFilterMainType.Butterworth;
                    moFilterConditioning.SubFilterType = eFilterSubType.Lowpass;
                    break;
                case eWavelengthFilterType.Butterworth4Bandpass:
                    moFilterConditioning.MainFilterType = eFilterMainType.Butterworth;
                    moFilterConditioning.SubFilterType = eFilterSubType.Bandpass;
                    break;
                case eWavelengthFilterType.Detrend:
                    moFilterConditioning.MainFilterType = eFilterMainType.Detrend;
                    break;
                case eWavelengthFilterType.IRI:
                    moFilterConditioning.MainFilterType = eFilterMainType.IRI;
                    // IRI and PTRN both pass this fixed velocity to the native filter; no other
                    // type sets Velocity.
                    moFilterConditioning.Velocity = 79.9844F;
                    break;
                case eWavelengthFilterType.MovingAverageBandpass:
                    moFilterConditioning.MainFilterType = eFilterMainType.MovingAverage;
                    moFilterConditioning.SubFilterType = eFilterSubType.Bandpass;
                    break;
                case eWavelengthFilterType.MovingAverageHighpass:
                    moFilterConditioning.MainFilterType = eFilterMainType.MovingAverage;
                    moFilterConditioning.SubFilterType = eFilterSubType.Highpass;
                    break;
                case eWavelengthFilterType.MovingAverageLowpass:
                    moFilterConditioning.MainFilterType = eFilterMainType.MovingAverage;
                    moFilterConditioning.SubFilterType = eFilterSubType.Lowpass;
                    break;
                case eWavelengthFilterType.PTRN:
                    moFilterConditioning.MainFilterType = eFilterMainType.RN;
                    moFilterConditioning.Velocity = 79.9844F;
                    break;
            }
        }

        /// <summary>
        /// Success stays false unless the native call reports success and its output range passes
        /// the check. The None type bypasses native code and returns the input unchanged as both
        /// cropped and uncropped values.
        /// </summary>
        public WavelengthFilterResults RunFilter(float afSampleInterval, ref float[] afInput)
        {
            WavelengthFilterResults oResults = new WavelengthFilterResults();
            int iLowerBound = afInput.GetLowerBound(0);
            int iUpperBound = afInput.GetUpperBound(0);

            if (FilterType == eWavelengthFilterType.None)
            {
                oResults.CroppedValues.SetValues(afInput);
                oResults.UncroppedValues.SetValues(afInput);
                oResults.UncroppedStartIndex.SetValue(iLowerBound);
                oResults.UncroppedStopIndex.SetValue(iUpperBound);
                oResults.Success = true;
            }
            else
            {
                // Refreshes the structure so any property changes made since construction reach
                // the native call.
                InitializeFortran();

                if (FilterType == eWavelengthFilterType.IRI)
                {
                    // Only the cropped array is relabelled; the uncropped array keeps the metre
                    // unit set by WavelengthFilterResults.
                    oResults.CroppedValues.SetUnit(eUnit.MillimeterPerMeter, false);
                }
                else
                {
                    oResults.CroppedValues.SetUnit(eUnit.Meters, false);
                }

                // The output buffer matches the input length, and the native routine writes into
                // it.
                float[] afOutput = new float[afInput.Length];
                // Stays Unspecified if the call throws, so a thrown exception is handled like any
                // other failed return below.
                FortranReturnValue rValue = FortranReturnValue.Unspecified;

                try
                {
                    FortranEvent FEvent = new FortranEvent();
                    rValue = NativeMethods.BRAVARENFilter(afInput.Length, iLowerBound, iUpperBound, afSampleInterval, ref moFilterConditioning, afInput, afOutput, ref FEvent);
                }
                catch
                {
                    // Preventing catastrophic failure here.  The return value takes care of failures.
                }

                if (rValue == FortranReturnValue.Success)
                {
                    // These are read from the structure after the call, so they hold whatever the
                    // native routine left there.
                    int iOutputStart = moFilterConditioning.OutputStartIndex;
                    int iOutputStop = moFilterConditioning.OutputStopIndex;
                    int iOutputSize = iOutputStop - iOutputStart + 1;

                    // For 1000 samples with indices 100 to 899, the size is 800 and the check
                    // passes. A range that fails leaves Success false, but the uncropped fields
                    // below are still filled.
                    if ((iOutputStart >= 0) && (iOutputStop >= iOutputStart) && (iOutputSize <= afOutput.Length))
                    {
                        // A range that covers the whole buffer is stored without copying.
                        if ((iOutputStart == 0) && (iOutputStop == afOutput.GetUpperBound(0)))
                        {
                            oResults.CroppedValues.SetValues(afOutput);
                            oResults.Success = true;
                        }
                        else
                        {
                            float[] afCropped = new float[iOutputSize];
                            // With start 100 and size 800, samples 100 through 899 become indices
                            // 0 through 799 of the cropped array.
                            Array.Copy(afOutput, iOutputStart, afCropped, 0, iOutputSize);
                            oResults.CroppedValues.SetValues(afCropped);
                            oResults.Success = true;
                        }
                    }

                    // Set on any successful native return, even when the range check above failed.
                    oResults.UncroppedValues.SetValues(afOutput);
                    oResults.UncroppedStartIndex.SetValue(iOutputStart);
                    oResults.UncroppedStopIndex.SetValue(iOutputStop);
                }
            }

            return oResults;
        }

        #endregion Private Methods
    }
}
