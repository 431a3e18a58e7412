using System;

namespace Analysis.Statistics
{
    /// <summary>
    /// A three-component vector (x forward, y lateral, z vertical) that can be turned by attitude
    /// angles.
    /// </summary>
    public class Vector3
    {
        public double x;
        public double y;
        public double z;

        public Vector3(double x, double y, double z)
        {
            this.x = x;
            this.y = y;
            this.z = z;
        }

        /// <summary>
        /// Returns the vector turned by angles in degrees, right-handed: first roll about x,
        /// then pitch about y, then yaw about z.
        /// </summary>
        public Vector3 Rotate(double pitchDegrees, double rollDegrees, double yawDegrees)
        {
            double r = rollDegrees * Math.PI / 180.0;
            double p = pitchDegrees * Math.PI / 180.0;
            double w = yawDegrees * Math.PI / 180.0;

            // roll about x
            double y1 = y * Math.Cos(r) - z * Math.Sin(r);
            double z1 = y * Math.Sin(r) + z * Math.Cos(r);
            // pitch about y
            double x2 = x * Math.Cos(p) + z1 * Math.Sin(p);
            double z2 = -x * Math.Sin(p) + z1 * Math.Cos(p);
            // yaw about z
            double x3 = x2 * Math.Cos(w) - y1 * Math.Sin(w);
            double y3 = x2 * Math.Sin(w) + y1 * Math.Cos(w);

            return new Vector3(x3, y3, z2);
        }
    }
}
