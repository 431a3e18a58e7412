using System;

namespace FenveDor.Orientation
{
    /// <summary>
    /// Scale factors of the inertial sensor models the system records (the same constants as the
    /// IsmTimeDomainImu packets). Only the G365 reports attitude, in the 32-byte record.
    /// </summary>
    [Serializable]
    public class EpsonCharacteristic
    {
        public string Model { get; private set; }
        public bool Attitude { get; private set; }
        public double GyroSF_DegPerSec { get; private set; }
        /// <summary>
        /// G per count.
        /// </summary>
        public double AccelerometerSF_mG { get; private set; }
        public double Temperature_SF_DegC { get; private set; }

        public static readonly EpsonCharacteristic G354PDH0 = new EpsonCharacteristic
        {
            Model = "G354PDH0", Attitude = false, GyroSF_DegPerSec = 0.016, AccelerometerSF_mG = 0.0002, Temperature_SF_DegC = -0.0037918
        };

        public static readonly EpsonCharacteristic G365PDF0 = new EpsonCharacteristic
        {
            Model = "G365PDF0", Attitude = true, GyroSF_DegPerSec = 0.0151515151515152, AccelerometerSF_mG = 0.0004, Temperature_SF_DegC = -0.0037918
        };

        /// <summary>
        /// The characteristic for a model name as written in the IMU header; any name that is not
        /// a G365 gives the G354.
        /// </summary>
        public static EpsonCharacteristic GetCharacteristic(string model)
        {
            return model != null && model.ToUpperInvariant().Contains("G365") ? G365PDF0 : G354PDH0;
        }
    }
}
