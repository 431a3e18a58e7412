using System;
using Analysis.Interpolation;

namespace FenveDor.Orientation
{
    /// <summary>
    /// Time-ordered attitude records with a time-based lookup.
    /// </summary>
    [Serializable]
    public class ImuOrientations
    {
        public ImuOrientation[] Values { get; set; }

        //Index tracking to improve performance
        private int _lastGetIndex = 1;

        public ImuOrientations()
        {
            Values = new ImuOrientation[0];
        }

        public ImuOrientations(ImuOrientation[] o)
        {
            Values = (ImuOrientation[])o.Clone();
        }

        /// <summary>
        /// Pitch, roll and yaw at time, interpolated between the records around it; Values must
        /// be sorted by Seconds. False, with zeros, when time is outside the records.
        /// </summary>
        public bool TryGetValues(double time, out double pitch, out double roll, out double yaw)
        {
            ImuOrientation o1 = null, o2 = null;

            //Loop until found
            while (true)
            {
                var found = false;
                var sought = _lastGetIndex > 1;

                for (var i = _lastGetIndex; i < Values.Length; i++)
                {
                    if (Values[i].Seconds > time && (i == 1 || Values[i - 1].Seconds <= time))
                    {
                        o1 = Values[i - 1];
                        o2 = Values[i];
                        found = true;

                        _lastGetIndex = i;
                        break;
                    }
                }

                if (found || sought == false)
                    break;

                //Reset when we run out of records
                _lastGetIndex = 1;
            }

            if (o1 != null && o2 != null)
            {
                pitch = Linear.InterpolateBetween(o1.Seconds, o1.Pitch, o2.Seconds, o2.Pitch, time);
                roll = Linear.InterpolateBetween(o1.Seconds, o1.Roll, o2.Seconds, o2.Roll, time);
                yaw = Linear.InterpolateBetween(o1.Seconds, o1.Yaw, o2.Seconds, o2.Yaw, time);
                return true;
            }

            pitch = roll = yaw = 0;
            return false;
        }
    }
}
