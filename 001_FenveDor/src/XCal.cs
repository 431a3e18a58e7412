/*
 * Holds x-axis calibration polynomials keyed by an integer Y and turns them into arrays of
 * cumulative x positions. Each XCalibration gives the step between samples as a quadratic in the
 * sample index, and ToXArray adds those steps up. XCalibration3D keeps one entry per Y in a
 * dictionary, picks the exact or clamped entry in GetXArray, and round-trips through XML.
 * XmlSerializer cannot write the dictionary, so TableEntries carries it on write, while
 * Deserialize reads the XML by hand.
 */
using Analysis.Statistics;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace FenveDor
{

    [XmlRoot("XCalibration")]
    public class XCalibration
    {
        [XmlElement] public int Y { get; set; }
        /// <summary>
        /// Coefficients default to 1, so an entry built without arguments steps by i*i + i + 1.
        /// </summary>
        [XmlElement] public double P0 { get; set; } = 1;
        [XmlElement] public double P1 { get; set; } = 1;
        [XmlElement] public double P2 { get; set; } = 1;


        public XCalibration()
        {
        }

        /// <summary>
        /// coefficients needs at least three elements, taken in order as P0, P1 and P2.
        /// </summary>
        public XCalibration(int y, double[] coefficients)
        {
            Y = y;
            P0 = coefficients[0];
            P1 = coefficients[1];
            P2 = coefficients[2];
        }

        internal float[] ToXArray(int nsamp)
        {
            double x = 0;
            float[] values = new float[nsamp];
            for (int i = 0; i < nsamp; i++)
            {
                // The running total is stored before the step is added, so values[0] is always 0.
                // With all coefficients 1 the steps are 1, 3, 7, and the array begins 0, 1, 4, 11.
                values[i] = (float)x;
                x += toDeltaX(i);
            }
            return values;
        }

        private double toDeltaX(int i)
        {
            return P2 * i * i + P1 * i + P0;
        }
    }


    [Serializable]
    [XmlRoot("XCalibration3D")]
    public class XCalibration3D
    {

        [XmlElement] public double ZeroPitch { get; set; }
        [XmlElement] public double ZeroRoll { get; set; }


        public static XCalibration3D SN2163()
        {
            XCalibration3D toReturn = new XCalibration3D();

            List<double> pCoefficients;

            float[] sum = new float[] { 1024.415f, 1694.095f, 2372.315f, 3035.8875f };
            float[] val = new float[] { 1.0773146f, 1.0471143f, 1.0501447f, 1.0943137f };
            // Fits a second-degree polynomial to four sample points, after dividing each sum by
            // the same divisor, and stores the three coefficients under Y -24; the blocks below do
            // the same for the other keys.
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(-24, new XCalibration(-24, pCoefficients.ToArray()));

            sum = new float[] { 1021.485f, 1692.63f, 2373.535f, 3040.04f };
            val = new float[] { 1.0757177f, 1.0441166f, 1.0448682f, 1.0902123f };
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(-18, new XCalibration(-18, pCoefficients.ToArray()));

            sum = new float[] { 1019.0425f, 1692.14f, 2374.27f, 3042.2375f };
            val = new float[] { 1.0725623f, 1.0411208f, 1.0441166f, 1.086158f };
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(-12, new XCalibration(-12, pCoefficients.ToArray()));

            sum = new float[] { 1016.115f, 1691.1625f, 2375.4875f, 3045.1675f };
            val = new float[] { 1.0694094f, 1.0381649f, 1.0403821f, 1.0845349f };
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(-6, new XCalibration(-6, pCoefficients.ToArray()));

            sum = new float[] { 1012.9425f, 1685.55f, 2371.8274f, 3047.8525f };
            val = new float[] { 1.0670588f, 1.0478703f, 1.0250127f, 1.0805144f };
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(0, new XCalibration(0, pCoefficients.ToArray()));

            sum = new float[] { 1010.01f, 1689.2075f, 2377.6875f, 3051.0276f };
            val = new float[] { 1.0639539f, 1.0308068f, 1.035203f, 1.078123f };
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(6, new XCalibration(6, pCoefficients.ToArray()));

            sum = new float[] { 1004.8825f, 1687.5f, 2379.6375f, 3056.885f };
            val = new float[] { 1.0585302f, 1.0257298f, 1.0293596f, 1.0717622f };
            pCoefficients = PolynomialLeastSquares.FindPolynomialLeastSquaresFit((from x in sum select x / 0.9765625f).ToArray(), val, 2);
            toReturn.Table.Add(18, new XCalibration(18, pCoefficients.ToArray()));

            return toReturn;
        }

        /// <summary>
        /// XmlSerializer skips this dictionary; TableEntries carries its contents.
        /// </summary>
        [XmlIgnore] public Dictionary<int, XCalibration> Table = new Dictionary<int, XCalibration>();

        [XmlArray("Table")]
        [XmlArrayItem("XCalibration")]
        public XCalibration[] TableEntries
        {
            // The getter returns a new array each time, so editing that array does not change
            // Table.
            get { return Table.Values.ToArray(); }
            set
            {
                Table = new Dictionary<int, XCalibration>();
                // The setter rebuilds the dictionary from scratch and keeps the first entry for
                // any duplicate Y.
                foreach (XCalibration c in value) if (!Table.ContainsKey(c.Y)) Table.Add(c.Y, c);
            }
        }

        public XCalibration3D()
        {
        }

        public float[] GetXArray(int y, int nsamp)
        {
            // An exact key wins. Otherwise, a y above or below the table is clamped to the largest
            // or smallest key.
            if (Table.ContainsKey(y)) return Table[y].ToXArray(nsamp);

            List<int> keys = new List<int>(Table.Keys);
            int index = keys.BinarySearch(y);

            // Max and Min throw on an empty table, so at least one entry is required.
            int yMax = Table.Keys.Max();
            if (y > yMax) return Table[yMax].ToXArray(nsamp);
            int yMin = Table.Keys.Min();
            if (y < yMin) return Table[yMin].ToXArray(nsamp);

            float[] values = new float[nsamp];
            // A y inside the key range with no exact entry gets a linear ramp instead: nsamp 4
            // gives 0, 1000, 2000, 3000.
            for (int i = 0; i < values.Length; i++) values[i] = ((float)i / nsamp) * 4000;
            return values;

        }

        public void Serialize(string path)
        {
            System.Xml.Serialization.XmlSerializer xs = new System.Xml.Serialization.XmlSerializer(typeof(XCalibration3D));

            // Overwrites any existing file and writes UTF-16 text.
            TextWriter sw = new StreamWriter(path, false, Encoding.Unicode);
            try
            {
                xs.Serialize(sw, this);
            }
            catch (Exception e)
            {
                // Serialization errors are only printed to the console; an error while opening the
                // file is not caught.
                Console.WriteLine("XCalibration3D: {0}", "Serialize error - " + e.Message);
            }

            sw.Close();
        }

        public static XCalibration3D Deserialize(MemoryStream ms)
        {

            XCalibration3D toReturn = new XCalibration3D();

            XmlDocument doc = new XmlDocument();
            // A null resolver stops the loader from fetching external resources.
            doc.XmlResolver = null;
            doc.Load(ms);
            XmlNodeList elemList = doc.GetElementsByTagName("ZeroPitch");
            double value = 0;
            // ZeroPitch must be present, or elemList[0] is null and the read throws; text that
            // does not parse leaves the value at 0.
            if (double.TryParse(elemList[0].InnerText, out value))
            {
                toReturn.ZeroPitch = value;
            }

            elemList = doc.GetElementsByTagName("ZeroRoll");
            double value1 = 0;
            // ZeroRoll follows the same rule as ZeroPitch.
            if (double.TryParse(elemList[0].InnerText, out value1))
            {
                toReturn.ZeroRoll = value1;
            }

            // Only XCalibration elements under the root's Table element are read.
            XmlNodeList nodes = doc.SelectNodes("/XCalibration3D/Table/XCalibration");
            foreach (XmlNode node in nodes)
            {
                try
                {
                    // The key is read from the child element named Y, as Serialize writes it, or
                    // from X. Any entry that fails to parse is skipped silently, and for a
                    // duplicate key the first entry is kept.
                    XCalibration entry = new XCalibration(int.Parse((node["Y"] ?? node["X"]).InnerText), new double[] { double.Parse(node["P0"].InnerText), double.Parse(node["P1"].InnerText), double.Parse(node["P2"].InnerText) });
                    if (!toReturn.Table.ContainsKey(entry.Y)) toReturn.Table.Add(entry.Y, entry);
                }
                catch
                {
                }
            }

            return toReturn;
        }
    }







}
