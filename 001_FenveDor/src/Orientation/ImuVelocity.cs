/*
 * Immutable velocity record holding a time, a trigger number and north, east and up components.
 * Unlike ImuSample it has no synchronisation offset, so Seconds is the constructor's ts;
 * ImuVelocities uses Trigger as its spline x values.
 */
using System;

namespace FenveDor.Orientation
{
    [Serializable]
    public class ImuVelocity
    {
        public double Seconds { get; private set; }
        public uint Trigger { get; private set; }
        public double NorthMetersPerSec { get; private set; }
        public double EasthMetersPerSec { get; private set; }
        public double UphMetersPerSec { get; private set; }

        public ImuVelocity(double ts, uint trigger, double vNorth, double vEast, double vUp)
        {
            Seconds = ts;
            Trigger = trigger;
            NorthMetersPerSec = vNorth;
            EasthMetersPerSec = vEast;
            UphMetersPerSec = vUp;
        }
    }
}
