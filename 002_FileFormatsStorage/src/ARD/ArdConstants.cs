namespace FileFormatsStorage.ARD
{
    /// <summary>
    /// An ARD file's constants.
    /// </summary>
    static class Constants
    {
        /* Scaling Factors */
        /// <summary>
        /// The profile scalar.
        /// </summary>
        internal static readonly double PROFILE_SCALE_IN = 2000.0;

        /// <summary>
        /// The laser scalar.
        /// </summary>
        internal static readonly double LASER_SCALE_IN = 8192.0;

        /// <summary>
        /// The accelerometer scalar.
        /// </summary>
        internal static readonly double ACCELEROMETER_SCALE_G = 65536.0 / 10.0;

        /// <summary>
        /// The speed scalar.
        /// </summary>
        internal static readonly double SPEED_SCALE_MPH = 65535.0 / 100.0;

        /// <summary>
        /// The temperature scalar.
        /// </summary>
        internal static readonly double TEMPERATURE_SCALE_F = 10.0;
    }

    /// <summary>
    /// An ARD file's extensions.
    /// </summary>
    public class Extensions
    {
        /// <summary>
        /// The output ARD ext.
        /// </summary>
        public const string OUTPUT_EXT = ".ard";

        /// <summary>
        /// The meta data ext.
        /// </summary>
        public const string METADATA_EXT = ".meta";

        /// <summary>
        /// The profile 1 ext.
        /// </summary>
        public const string PROFILE_1_EXT = ".pro1";

        /// <summary>
        /// The profile 2 ext.
        /// </summary>
        public const string PROFILE_2_EXT = ".pro2";

        /// <summary>
        /// The profile 3 ext.
        /// </summary>
        public const string PROFILE_3_EXT = ".pro3";

        /// <summary>
        /// The profile 4 ext.
        /// </summary>
        public const string PROFILE_4_EXT = ".pro4";

        /// <summary>
        /// The profile 5 ext.
        /// </summary>
        public const string PROFILE_5_EXT = ".pro5";

        /// <summary>
        /// The texture 1 ext.
        /// </summary>
        public const string TEXTURE_1_EXT = ".txt1";

        /// <summary>
        /// The texture 2 ext.
        /// </summary>
        public const string TEXTURE_2_EXT = ".txt2";

        /// <summary>
        /// The texture 3 ext.
        /// </summary>
        public const string TEXTURE_3_EXT = ".txt3";

        /// <summary>
        /// The texture 4 ext.
        /// </summary>
        public const string TEXTURE_4_EXT = ".txt4";

        /// <summary>
        /// The texture 5 ext.
        /// </summary>
        public const string TEXTURE_5_EXT = ".txt5";

        /// <summary>
        /// The IMU 1 ext.
        /// </summary>
        public const string IMU_1_EXT = ".imu1";

        /// <summary>
        /// The imu 2 ext.
        /// </summary>
        public const string IMU_2_EXT = ".imu2";

        /// <summary>
        /// The IMU 3 ext.
        /// </summary>
        public const string IMU_3_EXT = ".imu3";

        /// <summary>
        /// The IMU 4 ext.
        /// </summary>
        public const string IMU_4_EXT = ".imu4";

        /// <summary>
        /// The IMU 5 ext.
        /// </summary>
        public const string IMU_5_EXT = ".imu5";

        /// <summary>
        /// The AUX 1 ext.
        /// </summary>
        public const string AUX_1_EXT = ".aux1";

        /// <summary>
        /// The aux 2 ext.
        /// </summary>
        public const string AUX_2_EXT = ".aux2";

        /// <summary>
        /// The AUX 3 ext.
        /// </summary>
        public const string AUX_3_EXT = ".aux3";

        /// <summary>
        /// The AUX 4 ext.
        /// </summary>
        public const string AUX_4_EXT = ".aux4";

        /// <summary>
        /// The AUX 5 ext.
        /// </summary>
        public const string AUX_5_EXT = ".aux5";

        /// <summary>
        /// The temperature ext.
        /// </summary>
        public const string TEMPERATURE_EXT = ".temp";

        /// <summary>
        /// The 1 wire temperature 1 ext.
        /// </summary>
        public const string TEMP1_1WIRE_EXT = ".owt1";

        /// <summary>
        /// The 1 wire temperature 2 ext.
        /// </summary>
        public const string TEMP2_1WIRE_EXT = ".owt2";

        /// <summary>
        /// The 1 wire temperature 3 ext.
        /// </summary>
        public const string TEMP3_1WIRE_EXT = ".owt3";

        /// <summary>
        /// The 1 wire temperature 4 ext.
        /// </summary>
        public const string TEMP4_1WIRE_EXT = ".owt4";

        /// <summary>
        /// The 1 wire temperature 5 ext.
        /// </summary>
        public const string TEMP5_1WIRE_EXT = ".owt5";

        /// <summary>
        /// The system ext.
        /// </summary>
        public const string SYSTEM_EXT = ".syst";

        /// <summary>
        /// The dynamic header ext.
        /// </summary>
        public const string DYNAMIC_HEADER_EXT = ".hdr";

        /// <summary>
        /// The dynamic override ext.
        /// </summary>
        public const string OVERRIDES_EXT = ".ovr";

        /// <summary>
        /// The value override ext.
        /// </summary>
        public const string VALUE_OVERRIDES_EXT = ".vor";

        /// <summary>
        /// The events ext.
        /// </summary>
        public const string EVENTS_EXT = ".evt";

        /// <summary>
        /// The diagnostics ext.
        /// </summary>
        public const string DIAG_EXT = ".diag";

        /// <summary>
        /// The psm diagnositcs ext.
        /// </summary>
        public const string DIAG_PSM_EXT = ".psmd";

        /// <summary>
        /// The transverse file.
        /// </summary>
        public const string TRANSVERSE_FILE_EXT = ".gvd";

        /// <summary>
        /// The lane edge file.
        /// </summary>
        public const string LANE_EDGE_FILE_EXT = ".edge";

        /// <summary>
        /// The feature data file.
        /// </summary>
        public const string FEATURE_DATA_FILE_EXT = ".fdata";

        /// <summary>
        /// The inertial measurement data.
        /// </summary>
        public const string IMU_EXT = ".imu";

        /// <summary>
        /// The background GPS data.
        /// </summary>
        public const string GPS_EXT = ".gps";

        /// <summary>
        /// The background TPS data.
        /// </summary>
        public const string TPS_EXT = ".tps";

        /// <summary>
        /// The calibration values.
        /// </summary>
        public const string CALX_EXT = ".calx";

        /// <summary>
        /// The x reference values.
        /// </summary>
        public const string REFX_EXT = ".refx";

        /// <summary>
        /// The redirected comment port binary ext.
        /// </summary>
        public const string COM_EXT = ".com";

        /// <summary>
        /// Span data is listed in AsciiExportExtensions but not in FileExtensions.
        /// </summary>
        public const string SPAN_EXT = ".span";

        /// <summary>
        /// The image ext.
        /// </summary>
        public const string IMAGE_EXT = ".jpg";

        /// <summary>
        /// The internal GPS ref ext.
        /// </summary>
        public const string INTERNAL_GPS_REF_EXT = ".igr";

        /// <summary>
        /// The image directory suffix.
        /// </summary>
        public const string IMAGE_SUFIX = "_Images";

        /// <summary>
        /// Initializes a new instance of the <see cref="Extensions" /> class.
        /// </summary>
        public Extensions()
        {
        }

        /// <summary>
        /// These are the companion file suffixes listed for one recording. OUTPUT_EXT,
        /// INTERNAL_GPS_REF_EXT, SPAN_EXT and IMAGE_SUFIX are not included. Anything that walks
        /// this list sees only the entries here, in this order.
        /// </summary>
        public static string[] FileExtensions =
        {
            METADATA_EXT,
            PROFILE_1_EXT,
            PROFILE_2_EXT,
            PROFILE_3_EXT,
            PROFILE_4_EXT,
            PROFILE_5_EXT,
            TEXTURE_1_EXT,
            TEXTURE_2_EXT,
            TEXTURE_3_EXT,
            TEXTURE_4_EXT,
            TEXTURE_5_EXT,
            TEMPERATURE_EXT,
            SYSTEM_EXT,
            DYNAMIC_HEADER_EXT,
            OVERRIDES_EXT,
            EVENTS_EXT,
            DIAG_EXT,
            DIAG_PSM_EXT,
            TRANSVERSE_FILE_EXT,
            LANE_EDGE_FILE_EXT,
            FEATURE_DATA_FILE_EXT,
            IMU_EXT,
            TPS_EXT,
            GPS_EXT,
            CALX_EXT,
            REFX_EXT,
            COM_EXT,
            IMAGE_EXT,
            TEMP1_1WIRE_EXT,
            TEMP2_1WIRE_EXT,
            TEMP3_1WIRE_EXT,
            TEMP4_1WIRE_EXT,
            TEMP5_1WIRE_EXT,
            IMU_1_EXT,
            IMU_2_EXT,
            IMU_3_EXT,
            IMU_4_EXT,
            IMU_5_EXT,
            AUX_1_EXT,
            AUX_2_EXT,
            AUX_3_EXT,
            AUX_4_EXT,
            AUX_5_EXT
        };

        /// <summary>
        /// These are the suffixes listed for ASCII export: the profile channels, span data and the
        /// inertial channels. Texture, temperature and auxiliary channels are not included.
        /// </summary>
        public static string[] AsciiExportExtensions =
        {
            PROFILE_1_EXT,
            PROFILE_2_EXT,
            PROFILE_3_EXT,
            PROFILE_4_EXT,
            PROFILE_5_EXT,
            SPAN_EXT,
            IMU_EXT,
            IMU_1_EXT,
            IMU_2_EXT,
            IMU_3_EXT,
            IMU_4_EXT,
            IMU_5_EXT
        };
    }
}
