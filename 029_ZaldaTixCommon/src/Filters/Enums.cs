/*
 * Enumerations that classify a filter by its main algorithm, its output quantity (elevation or
 * slope) and its pass band, with Description text for display. In each enum, zero means none or
 * unspecified.
 */
using System.ComponentModel;

namespace ZaldaTix.Common.Filters
{
    public enum eFilterMainType
    {
        None = 0,

        [Description("Moving Average")]
        MovingAverage = 1,

        [Description("IRI")]
        IRI = 2,

        [Description("RN")]
        RN = 3,

        [Description("Butterworth")]
        Butterworth = 4,

        [Description("Anti-smoothing")]
        AntiSmoothing = 5,

        [Description("Detrend")]
        Detrend = 6,
    }

    public enum eFilterOutputType
    {
        Unspecified = 0,

        [Description("Elevation")]
        Elevation = 1,

        [Description("Slope")]
        Slope = 2,
    }

    public enum eFilterSubType
    {
        None = 0,

        [Description("Bandpass")]
        Bandpass = 1,

        [Description("Lowpass")]
        Lowpass = 2,

        [Description("Highpass")]
        Highpass = 3,
    }
}
