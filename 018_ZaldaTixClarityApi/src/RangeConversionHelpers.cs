/*
 * Converts range samples between float values and 16-bit codes. ToUnregistered rescales each array
 * to its own NaN-free minimum and maximum. ToRegistered maps codes back through a caller-supplied
 * baseline and interval, so a round trip restores the original values only when those arguments
 * match the scale that was used. Min serves the forward direction by skipping NaN elements.
 */
using System;
using System.Linq;

namespace ZaldaTix.Clarity.Api
{
    public class RangeConversionHelpers
    {
        public static ushort[] ToUnregistered(float[] registered)
        {
            ushort[] unregistered;
            if (registered.Length > 0)
            {
                // minValue maps to code 0; maxValue holds the span between minimum and maximum,
                // not the maximum itself.
                float minValue = Min(registered, true);
                float maxValue = registered.Max() - minValue;

                unregistered = new ushort[registered.Length];
                for (int i = 0; i < registered.Length; i++)
                {
                    if (float.IsNaN(registered[i]))
                    {
                        unregistered[i] = ushort.MaxValue;
                        continue;
                    }

                    // Valid values fall in 0 to 65534, which keeps 65535 for NaN; for [1, 3] the
                    // span is 2, so 1 gives 0 and 3 gives 65534.
                    unregistered[i] = (ushort)((ushort.MaxValue - 1) * (registered[i] - minValue) / maxValue);
                }
            }
            else
            {
                unregistered = Array.Empty<ushort>();
            }
            return unregistered;
        }

        [Obsolete("This method will be removed in the future. Use ToUnregistered(float[]) instead. Allowing any value to be specified for 'nanReplacement' can cause data loss.")]
        public static ushort[] ToUnregistered(float[] registered, ushort nanReplacement)
        {
            ushort[] unregistered;
            if (registered.Length > 0)
            {
                float minValue = Min(registered, true);
                float maxValue = registered.Max() - minValue;

                unregistered = new ushort[registered.Length];
                for (int i = 0; i < registered.Length; i++)
                {
                    if (float.IsNaN(registered[i]))
                    {
                        unregistered[i] = nanReplacement;
                        continue;
                    }

                    // This scales to the full 0 to 65535 range, so the largest value gets code
                    // ushort.MaxValue.
                    unregistered[i] = (ushort)(ushort.MaxValue * (registered[i] - minValue) / maxValue);
                }
            }
            else
            {
                unregistered = Array.Empty<ushort>();
            }
            return unregistered;
        }

        public static float[] ToRegistered(ushort[] unregistered, ushort invalidValue, float baseline, float interval)
        {
            float[] registered;
            if (unregistered.Length > 0)
            {
                registered = new float[unregistered.Length];
                for (int i = 0; i < registered.Length; i++)
                {
                    if (unregistered[i] == invalidValue)
                    {
                        registered[i] = float.NaN;
                        continue;
                    }

                    // Example: baseline 0.5, interval 0.001 and code 200 give 0.7.
                    registered[i] = baseline + (interval * unregistered[i]);
                }
            }
            else
            {
                registered = Array.Empty<float>();
            }
            return registered;
        }

        /// <summary>
        /// Throws on an empty array; with ignoreNaN, an array of only NaN returns float.MaxValue
        /// because no element replaces the starting value.
        /// </summary>
        private static float Min(float[] values, bool ignoreNaN)
        {
            if (values.Length == 0)
                throw new InvalidOperationException("values contains no elements.");

            float minValue = float.MaxValue;
            if (ignoreNaN)
            {
                for (int i = 0; i < values.Length; i++)
                {
                    if (float.IsNaN(values[i]))
                        continue;

                    if (minValue > values[i])
                        minValue = values[i];
                }
            }
            else
            {
                minValue = values.Min();
            }

            return minValue;
        }
    }
}
