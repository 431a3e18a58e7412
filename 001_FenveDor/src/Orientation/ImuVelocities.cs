/*
 * Holds ImuVelocity values and gives velocities two ways. TryGetValues brackets a time and passes
 * the two neighbours to Linear.InterpolateBetween, using the same resumable cursor scan as
 * ImuSamples. GetVelocities samples three cubic splines keyed by trigger and averages the results.
 * The splines are built once, on the first GetVelocities call that has data, and cached in fields,
 * so later changes to Values do not reach them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Analysis.Interpolation;

namespace FenveDor.Orientation
{
    [Serializable]
    public class ImuVelocities
    {
        public ImuVelocity[] Values { get; set; }

        //Index tracking to improve performance
        private int _lastGetIndex = 1;

        /// <summary>
        /// Each stays null until first use and is checked and built on its own.
        /// </summary>
        private CubicSpline _csVNorth = null, _csVEast = null, _csVUp = null;

        public ImuVelocities()
        {
            Values = new ImuVelocity[0];
        }

        public ImuVelocities(ImuVelocity[] o)
        {
            Values = (ImuVelocity[])o.Clone();
        }

        public bool TryGetValues(double time, out double northMetersPerSec, out double easthMetersPerSec, out double uphMetersPerSec)
        {
            ImuVelocity vel1 = null, vel2 = null;

            //Loop until found
            while (true)
            {
                var found = false;
                // A miss after starting past index 1 resets the cursor and scans once more from 1;
                // a miss from 1 ends the search and returns zeros.
                var sought = _lastGetIndex > 1;

                //Loop through remainder
                for (var i = _lastGetIndex; i < Values.Length; i++)
                {
                    // Any time below Values[1].Seconds pairs entries 0 and 1; fewer than two
                    // entries, or a time at or past the last Seconds, returns false.
                    if (Values[i].Seconds > time && (i == 1 || Values[i - 1].Seconds <= time))
                    {
                        vel1 = Values[i - 1];
                        vel2 = Values[i];
                        found = true;

                        _lastGetIndex = i;
                        break;
                    }
                }

                //Stop when found or when the search already started at the beginning
                if (found || sought == false)
                    break;

                //Reset when we run out of samples
                _lastGetIndex = 1;
            }

            if (vel1 != null && vel2 != null)
            {
                northMetersPerSec = Linear.InterpolateBetween(vel1.Seconds, vel1.NorthMetersPerSec, vel2.Seconds, vel2.NorthMetersPerSec, time);
                easthMetersPerSec = Linear.InterpolateBetween(vel1.Seconds, vel1.EasthMetersPerSec, vel2.Seconds, vel2.EasthMetersPerSec, time);
                uphMetersPerSec = Linear.InterpolateBetween(vel1.Seconds, vel1.UphMetersPerSec, vel2.Seconds, vel2.UphMetersPerSec, time);

                return true;
            }

            northMetersPerSec = easthMetersPerSec = uphMetersPerSec = 0;
            return false;
        }

        public bool GetVelocities(double triggerStart, int triggerCount, out double msNorth, out double msEast, out double msUp)
        {
            if (Values.Length == 0)
            {
                msNorth = double.NaN;
                msEast = double.NaN;
                msUp = double.NaN;

                return false;
            }

            if (_csVNorth == null)
            {
                var dictN = new Dictionary<uint, ImuVelocity>();

                // The first velocity seen for each trigger is kept, and later duplicates anywhere
                // in the array are dropped, so each spline has one y per x.
                foreach (var v in Values)
                    if (!dictN.ContainsKey(v.Trigger))
                        dictN.Add(v.Trigger, v);

                var xValuesN = dictN.Select(t => (double)t.Value.Trigger).ToArray();
                var yValuesN = dictN.Select(t => t.Value.NorthMetersPerSec).ToArray();

                _csVNorth = new CubicSpline(xValuesN, yValuesN, false);
            }

            if (_csVEast == null)
            {
                var dictE = new Dictionary<uint, ImuVelocity>();

                foreach (var v in Values)
                    if (!dictE.ContainsKey(v.Trigger))
                        dictE.Add(v.Trigger, v);

                var xValuesE = dictE.Select(t => (double)t.Value.Trigger).ToArray();
                var yValuesE = dictE.Select(t => t.Value.EasthMetersPerSec).ToArray();

                _csVEast = new CubicSpline(xValuesE, yValuesE, false);
            }

            if (_csVUp == null)
            {
                var dictU = new Dictionary<uint, ImuVelocity>();

                foreach (var v in Values)
                    if (!dictU.ContainsKey(v.Trigger))
                        dictU.Add(v.Trigger, v);

                var xValuesU = dictU.Select(t => (double)t.Value.Trigger).ToArray();
                var yValuesU = dictU.Select(t => t.Value.UphMetersPerSec).ToArray();

                _csVUp = new CubicSpline(xValuesU, yValuesU, false);
            }

            var vN = new List<double>();
            var vE = new List<double>();
            var vU = new List<double>();

            // The range is inclusive, giving triggerCount + 1 points: start 100 with count 4
            // samples 100 to 104, and a fractional start of 100.5 with count 2 samples 100.5,
            // 101.5 and 102.5.
            var toTrigger = triggerStart + triggerCount;

            for (var trig = triggerStart; trig <= toTrigger; trig++)
            {
                vN.Add(_csVNorth.Interpolate(trig));
                vE.Add(_csVEast.Interpolate(trig));
                vU.Add(_csVUp.Interpolate(trig));
            }

            // A negative triggerCount leaves the lists empty and Average throws.
            msNorth = vN.Average();
            msEast = vE.Average();
            msUp = vU.Average();

            return true;
        }
    }
}
