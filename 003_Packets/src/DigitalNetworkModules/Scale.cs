/*
 * Divisors that turn raw integer fields into physical units: a parser divides a raw count by one
 * of these. For example, a raw speed of 65535 divided by SPEED_MPH_SCALE gives 100.0.
 */
namespace Packets.DigitalNetworkModules
{
    public class Scale
    {
        public static readonly double PROFILE_SCALE             = 2000;    
        public static readonly double LASER_SCALE               = 8192;
        public static readonly double ACCEL_SCALE               = 6553.6;
        public static readonly double SPEED_MPH_SCALE           = 655.35;
        public static readonly double SPEED_FPS_SCALE           = 446.82954;
        public static readonly double SPEED_FPM_SCALE           = 7.4472;
        public static readonly double SPEED_KPH_SCALE           = 407.23;
        public static readonly double SPEED_MPS_SCALE           = 1466.03;
        public static readonly double SPEED_MPM_SCALE           = 24.4338;
        /// <summary>
        /// Raw temperatures are in tenths, so a raw 725 gives 72.5.
        /// </summary>
        public static readonly double TEMP_SCALE                = 10.0;
        public static readonly double AR900_SCALE               = 4161.535866830853;
        public static readonly double TEMP_1WIRE_SCALE          = 16.0;
    }
}
