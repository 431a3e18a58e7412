using System;
using System.Diagnostics;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Analysis.Interpolation;

namespace FenveDor
{
    /// <summary>
    /// Calibration of a transverse reference: its height (inches) at lateral locations (feet),
    /// and a polynomial in temperature (°F, constant term first) for the reference angle. Stored
    /// as XML (the .refx entry of a run).
    /// </summary>
    [Serializable]
    public class XCompensationReference
    {
        public DateTime CalibrationDate { get; set; }
        public double[] TempCorrections { get; set; } = new double[0];
        public double[] LocationFeet { get; set; } = new double[0];
        public double[] YInches { get; set; } = new double[0];

        /// <summary>
        /// Height of the reference at a lateral location, linear between the calibrated points
        /// and held at the end values beyond them; 0 without points.
        /// </summary>
        public double GetYInches(double locationFeet)
        {
            int n = Math.Min(LocationFeet.Length, YInches.Length);
            if (n == 0) return 0;
            if (locationFeet <= LocationFeet[0]) return YInches[0];
            for (int i = 1; i < n; i++)
                if (locationFeet <= LocationFeet[i])
                    return Linear.InterpolateBetween(LocationFeet[i - 1], YInches[i - 1], LocationFeet[i], YInches[i], locationFeet);
            return YInches[n - 1];
        }

        /// <summary>
        /// On failure the error is logged and null is returned, so no compensation is applied.
        /// </summary>
        public static XCompensationReference Deserialize(MemoryStream ms)
        {
            try
            {
                var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                using (var reader = XmlReader.Create(ms, settings))
                    return (XCompensationReference)new XmlSerializer(typeof(XCompensationReference)).Deserialize(reader);
            }
            catch (Exception ex)
            {
                RaltalinProGlobal.Write(new StackTrace(true), "XCompensationReference", "Deserialize - " + ex.Message);
                return null;
            }
        }
    }
}
