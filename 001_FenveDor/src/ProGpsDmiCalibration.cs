namespace FenveDor
{
    /// <summary>
    /// Each value is a single character code.
    /// </summary>
    public enum ProGpsDmiCalibration
    {
        NoSignal = 'N',

        Calibrated = 'C',

        Uncalibrated = 'U',

        Timeout = '!',

        /// <summary>
        /// The status byte held no calibration code.
        /// </summary>
        Undefined = 0
    }
}
