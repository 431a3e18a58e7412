/*
 * Collects samples pushed in time order and turns them into TimeAcetometerHeight arrays, taking
 * each sample's speed from a TimeDistance at that sample's time. One ToArray form can low-pass
 * acceleration and height first. The other fills NaN heights by interpolation and then removes the
 * mean from acceleration and height. Trigger flags are kept as the indices of samples pushed with
 * trigger set.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Analysis.Interpolation;
using FenveDor.Orientation;
using UnitsLib;

namespace Analysis.Profile
{
    public class TimeAcetometerHeightBuffer : IDisposable
    {
        private List<double> _time = new List<double>();
        private List<double> _accelerometer = new List<double>();
        private List<double> _height = new List<double>();
        private List<float> _temperature = new List<float>();
        private List<Int32> _triggerIndex = new List<int>();

        public void Push(double t, double a, double h, double v, float temp, bool trigger = false)
        {
            if (trigger)
            {
                // Count is read before the add, so the stored index is that of the sample being
                // pushed.
                _triggerIndex.Add(this.Count);
            }
            _time.Add(t);
            _accelerometer.Add(a);
            _height.Add(h);
            _temperature.Add(temp);
        }

        public int Count => _time.Count;

        public TimeAcetometerHeight[] ToArray(TimeDistance td, double LPF_Hz = 0)
        {
            TimeAcetometerHeight[] returnData = new TimeAcetometerHeight[_time.Count];

            // Filtering needs a positive cutoff and more than two samples; otherwise the raw
            // values are copied. The sample period comes from the first two times.
            if (LPF_Hz > 0 && _time.Count > 2)
            {
                double samplePeriod;
                samplePeriod = _time[1] - _time[0];

                double[] arrA = _accelerometer.ToArray();
                double[] arrH = _height.ToArray();
                Butterworth.ThirdOrderLowPass(samplePeriod, LPF_Hz, ref arrA);
                Butterworth.ThirdOrderLowPass(samplePeriod, LPF_Hz, ref arrH);

                for (int i = 0; i < returnData.Length; ++i)
                {
                    returnData[i] = new TimeAcetometerHeight(_time[i], arrA[i], arrH[i], (float)(td.Velocity(_time[i])), _temperature[i], _triggerIndex.Contains(i));
                }
            }
            else
            {
                for (int i = 0; i < returnData.Length; ++i)
                {
                    returnData[i] = new TimeAcetometerHeight(_time[i], _accelerometer[i], _height[i], (float)(td.Velocity(_time[i])), _temperature[i], _triggerIndex.Contains(i));
                }
            }
            return returnData;
        }

        public TimeAcetometerHeight[] ToArray(TimeDistance td, ImuSamples s, ImuOrientations o, double delay)
        {
            TimeAcetometerHeight[] returnData = new TimeAcetometerHeight[_time.Count];

            // Gaps in height are bridged before averaging, because a single NaN would make the
            // height average NaN. The buffer's own list is changed, so later ToArray calls see the
            // bridged values.
            BridgeInvalids(ref _height);

            for (int i = 0; i < returnData.Length; ++i)
            {
                returnData[i] = new TimeAcetometerHeight(_time[i], _accelerometer[i], _height[i], (float)(td.Velocity(_time[i])), _temperature[i], _triggerIndex.Contains(i));
            }
            // Mean acceleration is subtracted so the output averages zero; Average throws on an
            // empty buffer.
            double accAverage = returnData.Select(x => x.AccelerationMetersPerSecondSq).Average();

            for (int i = 0; i < returnData.Length; ++i)
            {
                returnData[i].AccelerationMetersPerSecondSq -= accAverage;
            }

            double avgPfl = returnData.Select(x => x.HeightMeters).Average();

            for (int i = 0; i < returnData.Length; ++i)
            {
                returnData[i].HeightMeters -= avgPfl;
            }

            return returnData;
        }

        /// <summary>
        /// Replaces each NaN by linear interpolation between the last valid index and the next
        /// valid one after it. Leading NaNs copy the first valid value, trailing NaNs copy the last
        /// one, and an all-NaN list becomes zeros. For example, 1, NaN, NaN, 4 becomes 1, 2, 3, 4.
        /// Filled values never become the left anchor, and the next valid index is searched again
        /// only once the loop reaches it.
        /// </summary>
        private static void BridgeInvalids(ref List<double> a)
        {
            int index = -1;
            int indexAfter = -1;
            for (int i = 0; i < a.Count; ++i)
            {
                if (double.IsNaN(a[i]))
                {
                    if (indexAfter < i + 1)
                    {
                        indexAfter = -1;
                        for (int k = i + 1; k < a.Count; ++k)
                        {
                            if (!double.IsNaN(a[k]))
                            {
                                indexAfter = k;
                                break;
                            }
                        }
                    }
                    if (index >= 0)
                    {
                        a[i] = (indexAfter > 0) ? Linear.InterpolateBetween(index, a[index], indexAfter, a[indexAfter], i) : a[index];
                    }
                    else
                    {
                        a[i] = (indexAfter > 0) ? a[indexAfter] : 0;
                    }
                }
                else
                {
                    index = i;
                }
            }
        }

        /// <summary>
        /// After Dispose the sample lists are null, so a later Push or ToArray throws.
        /// </summary>
        public void Dispose()
        {
            _time = null;
            _accelerometer = null;
            _height = null;
            _temperature = null;
        }
    }
}
