/*
 * Shared enumerations for the analyses: return codes from the FORTRAN library, joint
 * identification methods, ride quality indices, analysis kinds, continuous types, project views, a
 * yes/no pair for native calls, and wavelength filter types. Members with a Description attribute
 * carry the display text, which can differ from the member name. Several of these enums are passed
 * to native code as 4-byte integers, either directly or inside structs, so their numeric values
 * are part of that interface and must not be renumbered.
 */
using System.ComponentModel;

namespace ZaldaTix.Common
{
    /// <summary>
    /// Return value from FORTRAN library
    /// </summary>
    public enum FortranReturnValue
    {
        Unspecified = 0,

        Success = 1,

        Canceled = 2,

        Failed = 3,

        /// <summary>
        /// Value 4 is unassigned. The curl and warp analyzer compares raw integer codes rather than
        /// these members.
        /// </summary>
        Warning = 5,
    }

    /// <summary>
    /// Method for identifying joints in a profile
    /// </summary>
    public enum eJointIDMethod
    {
        [Description("None")]
        Undefined = 0,

        /// <summary>
        /// The display text differs from the member name, so a UI reading the Description shows
        /// "Original Pattern" for MSDot.
        /// </summary>
        [Description("Original Pattern")]
        MSDot = 1,

        [Description("Cumulative Pattern")]
        FLDot = 2,

        [Description("SMK Pattern")]
        SMK = 3,

        [Description("Pattern")]
        Pattern = 4,
    }

    /// <summary>
    /// The numeric value is written into RideQualityforGrind and sent to the native grinding
    /// routines, so the values must stay fixed.
    /// </summary>
    public enum RideQualityIndex
    {
        Undefined = 0,

        [Description("IRI")]
        IRI = 1,

        [Description("PTRN")]
        PTRN = 2,

        [Description("RN")]
        RN = 3,

        /// <summary>
        /// HRI, MRI, HRIandIRI and MRIandIRI all use the description "Special", so a description
        /// cannot be mapped back to a single member.
        /// </summary>
        [Description("Special")]
        HRI = 4,

        [Description("Special")]
        MRI = 5,

        [Description("RNO")]
        TwoProfileRN = 6,

        [Description("Special")]
        HRIandIRI = 7,

        [Description("Special")]
        MRIandIRI = 8,

        [Description("WIM")]
        WIM = 9,
    }

    /// <summary>
    /// Values 5 and 12 are not assigned to any member.
    /// </summary>
    public enum eAnalysisType
    {
        None = 0,

        [Description("Ride Stats")]
        RideStats = 1,

        [Description("PSD")]
        PowerSpectralDensity = 2,

        [Description("Profilograph")]
        Profilograph = 3,

        [Description("Moving Window Straightedge (MWS)")]
        RollingStraightedge = 4,

        [Description("X-Correlation")]
        CrossCorrelation = 6,

        [Description("PVT")]
        PrecisionBias = 7,

        [Description("Segmented Ride Stats")]
        SegmentedRideStats = 8,

        [Description("LR Stats")]
        LocalizedRoughness = 9,

        [Description("Ride Stats (Continuous)")]
        RideStatsContinuous = 10,

        [Description("Smoothness Assurance")]
        SmoothnessAssurance = 11,

        [Description("Profiler Certification")]
        ProfilerCertification = 13,

        [Description("Ride Quality")]
        RideQuality = 14,

        [Description("Auto Faulting")]
        AutomatedFaulting = 15,

        [Description("OWL")]
        OWL = 16,

        [Description("APS")]
        APS = 17,

        [Description("Curl and Warp")]
        CurlAndWarp = 18,

        [Description("Screener")]
        Screener = 19,

    }

    public enum eContinuousType
    {
        Undefined = 0,
        ShortContinuous = 1,
        LongContinuous = 2,
    }

    public enum eProjectView
    {
        None = 0,
        Home = 1,
        Viewer = 2,
        Editor = 3,
        Analysis = 10,
    }

    /// <summary>
    /// Yes/No value used for FORTRAN library that statically links bool
    /// </summary>
    public enum eLORDATIXYesNo
    {
        /// <summary>
        /// No member has value 0, so a default-initialized field of this type matches neither Yes
        /// nor No.
        /// </summary>
        eLORDATIXYes = 1,
        eLORDATIXNo = 2
    }

    /// <summary>
    /// The types of filters that can be applied to a wavelength filter analysis
    /// </summary>
    public enum eWavelengthFilterType
    {
        [Description("None")]
        None = 0,

        [Description("Butterworth 4 - bandpass")]
        Butterworth4Bandpass = 1,

        [Description("Butterworth 3 - lowpass")]
        Butterworth3Lowpass = 2,

        [Description("Butterworth 3 - highpass")]
        Butterworth3Highpass = 3,

        /// <summary>
        /// IRI, Detrend, AntiSmoothing and PTRN have no Description attribute, unlike the other
        /// members.
        /// </summary>
        IRI = 4,

        [Description("Moving average - 300 meter lowpass")]
        MovingAverageLowpass = 5,

        [Description("Moving average - 25-300 meter bandpass")]
        MovingAverageBandpass = 6,

        [Description("Moving average - 25 meter highpass")]
        MovingAverageHighpass = 7,

        Detrend = 8,

        AntiSmoothing = 9,

        PTRN = 10,
    }
}
