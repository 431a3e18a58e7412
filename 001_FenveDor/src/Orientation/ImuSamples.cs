/*
 * Keeps an array of ImuSample values and answers queries over it: the nearest sample by trigger, a
 * trigger-to-time cubic spline, and accelerometer values at a given time. BuildTriggerToTime and
 * TryGetValues both read Seconds when called, so SyncTime must run first if an offset applies.
 * TryGetValues keeps a cursor between calls, so ascending query times are found without rescanning
 * from the start.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Analysis.Interpolation;

namespace FenveDor.Orientation
{
    [Serializable]
    public class ImuSamples
    {
        public ImuSample[] Values { get; set; }

        //Index tracking to improve performance
        private int _lastGetIndex = 1;

        public ImuSamples()
        {
            Values = new ImuSample[0];
        }

        public ImuSamples(ImuSample[] o)
        {
            // Clone copies the array but not the samples, so the same ImuSample objects are shared
            // with the caller.
            Values = (ImuSample[])o.Clone();
        }

        /// <summary>
        /// Given a trigger value, return the sample whose trigger is closest
        /// </summary>
        /// <param name="trigger">Trigger value to look for</param>
        public ImuSample GetSample(double trigger)
        {
            // Keeps the sample with the smallest trigger distance; on a tie the later one wins, so
            // triggers 10 and 20 sought at 15 return 20. An empty array makes Aggregate throw.
            return Values.Aggregate((x, y) => Math.Abs(x.TriggerSequence - trigger) < Math.Abs(y.TriggerSequence - trigger) ? x : y);
        }
        public void SyncTime(double dt)
        {
            foreach (var v in Values)
                v.SynchronizedSeconds = dt;
        }

        public CubicSpline BuildTriggerToTime()
        {
            var times = new List<double>();
            var triggers = new List<double>();

            uint lastTrigger = 0;
            for (var i = 0; i < Values.Length; i++)
            {
                // Only a change from the previously kept trigger adds a point, so 5, 5, 6 keeps
                // the first 5 and the 6; since lastTrigger starts at 0, a leading trigger of 0 is
                // skipped.
                if (Values[i].TriggerSequence != lastTrigger)
                {
                    // The spline's y value is Seconds, the sample time less the offset.
                    times.Add(Values[i].Seconds);
                    triggers.Add(Values[i].TriggerSequence);

                    lastTrigger = Values[i].TriggerSequence;
                }
            }

            return new CubicSpline(triggers.ToArray(), times.ToArray(), false);
        }

        /// <summary>
        /// Brackets the time between two neighbouring samples, starting at the cursor left by the
        /// previous call, which begins at 1 because each match pairs index i with i − 1.
        /// </summary>
        public bool TryGetValues(double time, out double ax, out double ay, out double az)
        {
            ImuSample sample1 = null, sample2 = null;

            //Loop until found
            while (true)
            {
                var found = false;
                // True when this pass started past index 1, so a miss earns one rescan from index
                // 1 and the loop runs at most twice.
                var sought = _lastGetIndex > 1;

                //Loop through remainder
                for (var i = _lastGetIndex; i < Values.Length; i++)
                {
                    // Seconds are taken as ascending. Any time below Values[1].Seconds matches at
                    // i = 1 without checking Values[0], and a time at or past the last sample is
                    // never bracketed.
                    if (Values[i].Seconds > time && (i == 1 || Values[i - 1].Seconds <= time))
                    {
                        sample1 = Values[i - 1];
                        sample2 = Values[i];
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

            // With fewer than two samples nothing is found and all three outputs are zero.
            // Example: Seconds 0.0, 0.1, 0.2 and time 0.15 pair samples 1 and 2.
            if (sample1 != null && sample2 != null)
            {
                ax = Linear.InterpolateBetween(sample1.Seconds, sample1.XAccl_G, sample2.Seconds, sample2.XAccl_G, time);
                ay = Linear.InterpolateBetween(sample1.Seconds, sample1.YAccl_G, sample2.Seconds, sample2.YAccl_G, time);
                az = Linear.InterpolateBetween(sample1.Seconds, sample1.ZAccl_G, sample2.Seconds, sample2.ZAccl_G, time);

                return true;
            }

            ax = ay = az = 0;
            return false;
        }

        public double[] getAcclX() => Values.Select(x => x.XAccl_G).ToArray();
        public double[] getAcclY() => Values.Select(x => x.YAccl_G).ToArray();
        public double[] getAcclZ() => Values.Select(x => x.ZAccl_G).ToArray();
        public double[] getGyroX() => Values.Select(x => x.XGyro_DegSec).ToArray();
        public double[] getGyroY() => Values.Select(x => x.YGyro_DegSec).ToArray();
        public double[] getGyroZ() => Values.Select(x => x.ZGyro_DegSec).ToArray();
        public uint[] getTriggerSequence() => Values.Select(x => x.TriggerSequence).ToArray();
        public double[] getTemperature() => Values.Select(x => x.Temperature).ToArray();
        public double[] getSpeedMph() => Values.Select(x => x.SpeedMph).ToArray();
    }
}
