namespace FenveDor
{
    /// <summary>
    /// Lists the sources an alarm can come from.
    /// </summary>
    public enum ProfileAlarmSource
    {
        Laser,

        Accelerometer,

        Temperature,

        DMI,

        /// <summary>
        /// A gap in the recorded data.
        /// </summary>
        Gap,

        LaserBounce,

        /// <summary>
        /// The proximity sensor.
        /// </summary>
        ProX,

        Profiler,

        User
    }
}
