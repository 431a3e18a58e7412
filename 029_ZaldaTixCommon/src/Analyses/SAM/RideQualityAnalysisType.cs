/*
 * Ride quality evaluation kinds with display names; values 1 and 2 match eContinuousType's short
 * and long continuous.
 */
using System.ComponentModel;

namespace ZaldaTix.Common.Analyses.SAM
{
    public enum RideQualityAnalysisType
    {
        Undefined = 0,

        [Description("Short Continuous")]
        ShortContinuous = 1,

        [Description("Long Continuous")]
        LongContinuous = 2,

        [Description("Fixed Interval")]
        FixedInterval = 3,
    }
}
