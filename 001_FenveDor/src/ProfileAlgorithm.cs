namespace FenveDor
{
    /// <summary>
    /// Undefined is 0, and the values after it are implicit from 1, so reordering them changes the
    /// stored numbers.
    /// </summary>
    public enum ProfileAlgorithm
    {
        Undefined = 0,

        /// <summary>
        /// SensorEngine = Analog
        /// </summary>
        Analog,

        /// <summary>
        /// SensorEngine = Digital
        /// DeviceAttribute = DigitalProfilingSystem
        /// </summary>
        Digital_Spatial,

        /// <summary>
        /// SensorEngine = Digital
        /// DeviceAttribute = Point5RadianAnalogFilter_132HzAntiAliasingFilter
        /// </summary>
        Digital_Temporal_Standard,

        /// <summary>
        /// SensorEngine = Digital
        /// DeviceAttribute = DigitalNetworkModule_Profile
        /// </summary>
        Digital_Temporal_Intermediate,

        /// <summary>
        /// SensorEngine = Digital
        /// DeviceAttribute = NetworkModule_Profiler3K
        /// </summary>
        Digital_Temporal_Advanced,

        /// <summary>
        /// SensorEngine = DigitalVirtual
        /// </summary>
        RTP_Standard,

        /// <summary>
        /// SensorEngine = DigitalVirtualRtp
        /// </summary>
        RTP_NetworkModule,

        /// <summary>
        /// SensorEngine = DigitalVirtualRtp
        /// DeviceAttribute = RTP_Profiling_System
        /// </summary>
        RTP_ProfileEngine
    }
}
