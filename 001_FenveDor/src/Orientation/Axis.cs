using System.Collections.Generic;
using System.Linq;

namespace FenveDor.Orientation
{
    /// <summary>
    /// Turns x, y, z between sensor mountings. The 24 AxisConversion codes are the 24 ways a
    /// sensor's axes can lie along the vehicle's axes, taken in order of the axis permutation
    /// (x y z, x z y, y x z, y z x, z x y, z y x) and then of the signs; A is the identity.
    /// </summary>
    public static class Axis
    {
        private static readonly int[][] _rotations = BuildRotations();

        private static int[][] BuildRotations()
        {
            var list = new List<int[]>();
            int[][] perms = { new[] { 0, 1, 2 }, new[] { 0, 2, 1 }, new[] { 1, 0, 2 }, new[] { 1, 2, 0 }, new[] { 2, 0, 1 }, new[] { 2, 1, 0 } };
            int[][] signs = { new[] { 1, 1, 1 }, new[] { 1, -1, -1 }, new[] { -1, 1, -1 }, new[] { -1, -1, 1 }, new[] { -1, -1, -1 }, new[] { -1, 1, 1 }, new[] { 1, -1, 1 }, new[] { 1, 1, -1 } };
            foreach (int[] p in perms)
            {
                // an odd permutation needs an odd count of sign flips to stay a rotation
                bool odd = p[0] == 0 ? p[1] == 2 : (p[0] == 1 ? p[1] == 0 : p[1] == 1);
                foreach (int[] s in signs.Where(s => (s.Count(v => v < 0) % 2 == 1) == odd))
                    list.Add(new[] { p[0], p[1], p[2], s[0], s[1], s[2] });
            }
            return list.ToArray();
        }

        /// <summary>
        /// Expresses a vector given in the from mounting in the to mounting.
        /// </summary>
        public static void Convert(AxisConversion from, AxisConversion to, double x, double y, double z, out double xOut, out double yOut, out double zOut)
        {
            int[] f = _rotations[(int)from];
            int[] t = _rotations[(int)to];
            double[] v = { x, y, z };
            // from the sensor axes to the vehicle axes: component i of the sensor lies on axis f[i]
            double[] vehicle = new double[3];
            for (int i = 0; i < 3; i++) vehicle[f[i]] = f[i + 3] * v[i];
            // and back into the to sensor's axes
            xOut = t[3] * vehicle[t[0]];
            yOut = t[4] * vehicle[t[1]];
            zOut = t[5] * vehicle[t[2]];
        }
    }
}
