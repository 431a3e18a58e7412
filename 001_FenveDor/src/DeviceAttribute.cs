/*
 * Byte codes for device attributes from 0x00 to 0x23, with Undefined as 0, so an unset field reads
 * as Undefined; the analog filter entries take 0x01 to 0x06 and 0x08.
 */
namespace FenveDor
{
    public enum DeviceAttribute : byte
    {
        Undefined = 0x00,

        Point3RadianAnalogFilter_NoAntiAliasingFilter = 0x01,

        Point3RadianAnalogFilter_24HzAntiAliasingFilter = 0x02,

        Point8RadianAnalogFilter_NoAntiAliasingFilter = 0x03,

        Point8RadianAnalogFilter_132HzAntiAliasingFilter = 0x04,

        Point7RadianAnalogFilter_NoAntiAliasingFilter = 0x05,

        Point7RadianAnalogFilter_75HzAntiAliasingFilter = 0x06,

        DigitalProfilingSystem = 0x07,

        Point5RadianAnalogFilter_132HzAntiAliasingFilter = 0x08,

        RTP_Profiling_System = 0x09,

        DigitalNetworkModule_Profile = 0x0A,

        DigitalNetworkModule_RawLaser = 0x0B,

        DigitalNetworkModule_PSM = 0x0C,

        DigitalNetworkModule_Texture = 0x0D,

        DigitalNetworkModule_Compaction = 0x0E,

        DigitalNetworkModule_3D_2KCamera = 0x0F,

        DigitalNetworkModule_3D_4KCamera = 0x10,

        NetworkModule_Profiler3K = 0x11,

        /// <summary>
        /// Listed before 0x12 and 0x13, so declaration order is not value order here.
        /// </summary>
        NetworkModule_Profiler3K_IMU = 0x14,

        NetworkModule_RTP = 0x12,

        NetworkModule_SPAN = 0x13,

        /// <summary>
        /// Values jump from 0x14 to 0x1F; 0x15 to 0x1E are unassigned.
        /// </summary>
        DigitalNetworkModule_Transverse = 0x1F,

        /// <summary>
        /// CAMERA onward runs from 0x20 to 0x23 with no gaps.
        /// </summary>
        CAMERA = 0x20,

        /// <summary>
        /// A profile combined from other sensors.
        /// </summary>
        COMPOSITE = 0x21,

        UTV = 0x22,

        /// <summary>
        /// Set by the program for imported data with no device record.
        /// </summary>
        SystemDefined = 0x23
    }
}
