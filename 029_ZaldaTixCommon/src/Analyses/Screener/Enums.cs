using System.ComponentModel;

namespace ZaldaTix.Common.Analyses.Screener
{
    /// <summary>
    /// Describes the severity of high pass filter results
    /// </summary>
    public enum HighPassFilterSeverity
    {
        /// <summary>
        /// Members after Undefined take implicit values, so their order must stay fixed.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// The highpass filter results are not filtered
        /// </summary>
        [Description("Not filtered")]
        NotFiltered,

        /// <summary>
        /// The highpass filter results appear to be filtered
        /// </summary>
        [Description("Filtered")]
        Filtered,
    }

    /// <summary>
    /// Describes the resulting code from a high roughness analysis
    /// </summary>
    public enum HighRoughnessResultCode
    {
        /// <summary>
        /// ProfileTooShort is distinct from Failed, so callers can tell a short input apart from an
        /// analysis error.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// The high roughness analysis was successful
        /// </summary>
        Success,

        /// <summary>
        /// The high roughness analysis failed
        /// </summary>
        Failed,

        /// <summary>
        /// The profile is too short to perform a high roughness analysis
        /// </summary>
        ProfileTooShort,
    }

    /// <summary>
    /// Describes the severity of low pass filter results
    /// </summary>
    public enum LowPassFilterSeverity
    {
        /// <summary>
        /// Severity rises with the value: not, mildly, then severely filtered.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// The lowpass filter was not filtered
        /// </summary>
        [Description("Not filtered")]
        NotFiltered,

        /// <summary>
        /// The lowpass filter was mildly filtered
        /// </summary>
        [Description("Mildly filtered")]
        MildlyFiltered,

        /// <summary>
        /// The lowpass filter was severely filtered
        /// </summary>
        [Description("Severely filtered")]
        SeverelyFiltered,
    }

    /// <summary>
    /// Describes the resulting code from a low roughness analysis
    /// </summary>
    public enum LowRoughnessResultCode
    {
        /// <summary>
        /// Mirrors HighRoughnessResultCode value for value.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// The low roughness analysis was successful
        /// </summary>
        Success,

        /// <summary>
        /// The low roughness analysis failed
        /// </summary>
        Failed,

        /// <summary>
        /// The profile is too short to perform a low roughness analysis
        /// </summary>
        ProfileTooShort,
    }

    /// <summary>
    /// Describes the type of PSD based upon its skewness and kurtosis
    /// </summary>
    public enum SkewedPsdType
    {
        /// <summary>
        /// Members take implicit values 1 to 3.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// The PSD is considered a normal PSD
        /// </summary>
        Normal,

        /// <summary>
        /// The PSD is considered a wavy PSD
        /// </summary>
        Wavy,

        /// <summary>
        /// The PSD is considered a choppy PSD
        /// </summary>
        Choppy
    }

    /// <summary>
    /// Describes the types of straightedge responses
    /// </summary>
    public enum StraightedgeResponseType
    {
        /// <summary>
        /// Members take implicit values 1 to 3.
        /// </summary>
        Undefined = 0,

        /// <summary>
        /// The straightedge response is considered normal
        /// </summary>
        Normal,

        /// <summary>
        /// The straightedge response is too high
        /// </summary>
        High,

        /// <summary>
        /// The straightedge response is too low
        /// </summary>
        Low,
    }
}
