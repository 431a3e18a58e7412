/*
 * Declares three enumerations: Com logging functions, keys naming values that can be overridden,
 * and profile storage formats.
 */
using FenveDor;

namespace FileFormatsStorage.ARD.Header
{
    public enum ComLoggingFunction
    {
        Undefined = 0,
        NMEA,
        INSPVA,
    }

    /// <summary>
    /// Undefined is 0, so a default OverrideKey names no key.
    /// </summary>
    public enum OverrideKey
    {
        Undefined = 0,
        GpsOffsetFeet,
        TransverseOffsetFeet,
        HorizontalCalibrationFactor,
        TriggersPerFoot,
        BeginningReference,
        ReferenceUnits,
        AdjustedBeginTrigger,
        AdjustedEndTrigger,
        BeginTriggerDifference,
        EndTriggerDifference,
        ReferenceReceiverOffset,
        ImuDelayMilliseconds,
        ImuAccelerometerScale,
        IntermediateStopAndGo,
    }

    /// <summary>
    /// Full is 0 and so the default; Undefined comes last, as 7.
    /// </summary>
    public enum PofileStorageFormat
    {
        Full = 0,
        ProfileSpeed,
        Profile_Spatial,
        Profile_Time,
        RTP,
        RTP_NetMod3,
        RTP_Time,
        Undefined,
    }
}
