/*
 * String constants naming parameters; the assembly version and station unit keys start with $, and
 * the rest are upper-case names.
 */
namespace FenveDor
{
    public static class ParameterDefinitions
    {
        public const string AssemblyVersion = "$AssemblyVersion";
        public const string StationUnit = "$STATION_UNIT";
        public const string TapeWidth = "TAPE_WIDTH";
        public const string TapeOffset = "TAPE_OFFSET";
        public const string DmiInput = "DMI_INPUT";
        public const string DmiDelay = "DMI_DELAY_SEC";
        public const string GpsOffsetFt = "GPS_OFFSET_FT";
        public const string GpsOffsetFtTrans = "GPS_OFFSET_FT_TRANS";
        public const string GpsDelayMillisec = "GPS_DELAY_MSEC";
        /// <summary>
        /// The constant name and its key text differ here and on the next line, so search by value
        /// when tracing one of these keys.
        /// </summary>
        public const string TransverseOffsetFeet = "3D_OFFSET_FT";
        public const string TransverseRangeMillimeters = "3D_VERT_RANGE_MM";
        public const string CertificationLevel = "CERTIFICATION_LEVEL";
        public const string TexasBeginningReference = "TX_BEGINNING_STATION";
        /// <summary>
        /// Seven marker label keys whose letters match EventType's KEY_Z to KEY_M, in the same
        /// order.
        /// </summary>
        public const string KeyMarkerLabelZ = "MARKER_LABEL_Z";
        public const string KeyMarkerLabelX = "MARKER_LABEL_X";
        public const string KeyMarkerLabelC = "MARKER_LABEL_C";
        public const string KeyMarkerLabelV = "MARKER_LABEL_V";
        public const string KeyMarkerLabelB = "MARKER_LABEL_B";
        public const string KeyMarkerLabelN = "MARKER_LABEL_N";
        public const string KeyMarkerLabelM = "MARKER_LABEL_M";
        public const string RtpDigitalDivisor = "RTP_DIGITAL_DIVISOR";
    }
}
