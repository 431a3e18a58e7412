/*
 * Computes per-column statistics over jagged tables whose rows may differ in length. Each method
 * first finds the longest row, then gathers, for each column, the values from only the rows that
 * reach that column. The mean, the population or sample standard deviation, or the coefficient of
 * variation is then taken over those gathered values. The standard deviations are delegated to
 * StandardDeviation, and CVOfColumns takes them as input rather than computing them.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Analysis.Statistics
{
    public class Utilities
    {
        public static double[] AverageOfColumns(double[][] Table)
        {
            // get the maximum (longest) row
            int n = 0;
            // The column count is the length of the longest row, so every column has at least one
            // value; an empty table yields an empty result.
            for (int i = 0; i < Table.Length; i++) n = Math.Max(n, Table[i].Length);
            // create the output
            List<List<double>> columns = new List<List<double>>();
            for (int i = 0; i < n; i++) columns.Add(new List<double>());

            // Shorter rows simply contribute nothing to the later columns. Example: rows {1,2,3}
            // and {5,6} give columns {1,5}, {2,6} and {3}, with averages 3, 4 and 3.
            for (int i = 0; i < Table.Length; i++)
                for (int j = 0; j < Table[i].Length; j++)
                    columns[j].Add(Table[i][j]);

            double[] ret = new double[n];
            for (int i = 0; i < columns.Count; i++) ret[i] = columns[i].Average();

            return ret;
        }

        public static double[] PopulationStdDevOfColumns(double[][] Table)
        {
            // get the maximum (longest) row
            int n = 0;
            for (int i = 0; i < Table.Length; i++) n = Math.Max(n, Table[i].Length);
            // create the output
            List<List<double>> columns = new List<List<double>>();
            for (int i = 0; i < n; i++) columns.Add(new List<double>());

            for (int i = 0; i < Table.Length; i++)
                for (int j = 0; j < Table[i].Length; j++)
                    columns[j].Add(Table[i][j]);

            double[] ret = new double[n];
            int index = 0;
            foreach (List<double> v in columns)
            {
                // Each column is passed with its own length, so columns can have different sample
                // sizes.
                ret[index] = StandardDeviation.PopulationStandardDeviation(v.ToArray());
                index++;
            }

            return ret;
        }

        public static double[] SampleStdDevOfColumns(double[][] Table)
        {
            // get the maximum (longest) row
            int n = 0;
            for (int i = 0; i < Table.Length; i++) n = Math.Max(n, Table[i].Length);
            // create the output
            List<List<double>> columns = new List<List<double>>();
            for (int i = 0; i < n; i++) columns.Add(new List<double>());

            for (int i = 0; i < Table.Length; i++)
                for (int j = 0; j < Table[i].Length; j++)
                    columns[j].Add(Table[i][j]);

            double[] ret = new double[n];
            int index = 0;
            foreach (List<double> v in columns)
            {
                ret[index] = StandardDeviation.SampleStandardDeviation(v.ToArray());
                index++;
            }

            return ret;
        }

        public static double[] CVOfColumns(double[][] Table, double[] StdDev)
        {
            // get the maximum (longest) row
            int n = 0;
            for (int i = 0; i < Table.Length; i++) n = Math.Max(n, Table[i].Length);

            // create the output
            double[] avgCount = new double[n];
            double[] avgSum = new double[n];

            // Counts and sums are kept per column, so the mean divides by the rows that actually
            // reach that column, as AverageOfColumns does.
            for (int i = 0; i < Table.Length; i++)
                for (int j = 0; j < Table[i].Length; j++)
                {
                    // count
                    avgCount[j]++;
                    // sum
                    avgSum[j] += Table[i][j];
                }

            double[] avg = new double[n];
            // compute average
            for (int i = 0; i < avgCount.Length; i++)
            {
                avg[i] = avgSum[i]/avgCount[i];
            }
            // calculate coefficient of variation
            double[] ret = new double[n];
            // StdDev is matched to the columns by index, so it must have no more entries than the
            // longest row. Columns beyond its length stay 0 in the result.
            for (int i = 0; i < StdDev.Length; i++)
            {
                ret[i] = StdDev[i]/avg[i];
            }

            // return the result
            return ret;
        }
    }
}
