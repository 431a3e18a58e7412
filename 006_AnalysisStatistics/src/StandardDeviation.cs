using System;
using System.Linq;

namespace Analysis.Statistics
{
    /// <summary>
    /// Standard deviation of a set of values. The population form divides by n, the sample form
    /// by n - 1, so a single value gives 0 and NaN respectively.
    /// </summary>
    public static class StandardDeviation
    {
        public static double PopulationStandardDeviation(double[] values)
        {
            double mean = 0, sd = 0;
            PopulationStandardDeviation(values, ref mean, ref sd);
            return sd;
        }

        /// <summary>
        /// Gives the mean and the population standard deviation through the ref arguments.
        /// </summary>
        public static void PopulationStandardDeviation(double[] values, ref double mean, ref double standardDeviation)
        {
            mean = values.Average();
            standardDeviation = Math.Sqrt(SumOfSquares(values, mean) / values.Length);
        }

        public static double SampleStandardDeviation(double[] values)
        {
            return Math.Sqrt(SumOfSquares(values, values.Average()) / (values.Length - 1));
        }

        private static double SumOfSquares(double[] values, double mean)
        {
            double sum = 0;
            foreach (double v in values) sum += (v - mean) * (v - mean);
            return sum;
        }
    }
}
