/*
 * Describes a span of distance, in feet, to be ignored, together with the event type, description
 * and comment that go with it. XmlSerializer writes these as attributes. Metre properties convert
 * to and from the stored feet, and both ends default to -1. Equality treats ends within 0.001 ft
 * as equal. CollidesWith tests two spans for overlap, and IgnoreComparer orders spans by their
 * start.
 */
using System;
using System.Xml.Serialization;
using UnitsLib;

namespace FenveDor
{
    [Serializable]
    public class Ignore
    {
        #region Properties
        /// <summary>
        /// Tolerance in feet for Equals; it also scales the hash.
        /// </summary>
        public static readonly double epsilon = 0.001;
        /// <summary>
        /// The EventType of the data point that started the ignore.
        /// </summary>
        [XmlAttribute("Type")]
        public UInt16 Type { get { return _type; } set { _type = value; } }

        private UInt16 _type;

        private string _description=""; // (sensor data you want to ignore)
        private string _comment="";      // (why you're ignoring the data)
        [XmlAttribute("Description")]
        public string Description { get { return _description; } set { _description = value;  } }
        [XmlAttribute("Comment")]
        public string Comment { get { return _comment; } set { _comment = value;  } }

        /// <summary>
        /// Begin and End are the only stored positions; the metre properties read and write through
        /// them, so setting metres rewrites feet.
        /// </summary>
        [XmlAttribute("Begin")]
        public double StartingPointFt = -1;
        [XmlIgnore]
        public double StartingPointM { get { return StartingPointFt * Conversions.FEET_TO_METERS; } set { StartingPointFt = value * Conversions.METERS_TO_FEET; } }
        [XmlAttribute("End")]
        public double StoppingPointFt = -1;
        [XmlIgnore]
        public double StoppingPointM { get { return StoppingPointFt * Conversions.FEET_TO_METERS; } set { StoppingPointFt = value * Conversions.METERS_TO_FEET; } }

        /// <summary>
        /// TriggerNumber and Source are not written to XML, so they do not survive a serialize and
        /// deserialize round trip.
        /// </summary>
        [XmlIgnore]
        public double TriggerNumber { get; set; }
        [XmlIgnore]
        public EventSource Source { get; set; }
        #endregion

        /// <summary>
        /// Ignore Constructor
        /// </summary>
        public Ignore() : this(-1, -1)
        {
        }
        /// <summary>
        /// Ignore Constructor
        /// </summary>
        /// <param name="StartInFt">Starting Location, in Feet.</param>
        /// <param name="EndInFt">End Location, in Feet.</param>
        public Ignore(double StartInFt, double EndInFt)
        {
            StartingPointFt = StartInFt;
            StoppingPointFt = EndInFt;
        }

        #region Overrides
        public override string ToString()
        {
            return StartingPointFt + " ft to " + StoppingPointFt + " ft";
        }
        public override int GetHashCode()
        {
            // The hash is the truncated product of both ends times 0.001; for a span from 100 to
            // 200 ft that is (int)(20000 × 0.001) = 20.
            return (int)(epsilon * (StartingPointFt * StoppingPointFt));
        }
        public override bool Equals(object obj)
        {
            if (obj == null)
                return false;

            Ignore ri = obj as Ignore;
            if (ri == null)
                return false;

            // Both ends must lie within epsilon, so 100.0005 to 200 ft equals 100 to 200 ft, while
            // 100.002 to 200 ft does not.
            return (Math.Abs(StartingPointFt - ri.StartingPointFt) < epsilon) && (Math.Abs(StoppingPointFt - ri.StoppingPointFt) < epsilon);
        }
        #endregion

        #region Comparisons
        /// <summary>
        /// Spans that only touch do not collide: 0–100 and 100–200 fail every test, because starts
        /// are compared with &lt; end and ends with &gt; start; 0–100 and 50–150 collide through
        /// the second test.
        /// </summary>
        public bool CollidesWith(Ignore other)
        {
            // other lies within this
            if (((other.StartingPointFt >= StartingPointFt) && (other.StoppingPointFt <= StoppingPointFt)) ||
            // this.start <= other.start < this.end
                ((other.StartingPointFt >= StartingPointFt) && (other.StartingPointFt < StoppingPointFt)) ||
            // this.start < other.end <= this.end
                ((other.StoppingPointFt <= StoppingPointFt) && (other.StoppingPointFt > StartingPointFt)) ||
            // this lies within other
                ((StartingPointFt >= other.StartingPointFt) && (StoppingPointFt <= other.StoppingPointFt)))
                return true;
            return false;
        }
        #endregion
    }

    internal class IgnoreComparer : System.Collections.Generic.IComparer<Ignore>
    {
        public int Compare(Ignore x, Ignore y)
        {
            // Only starts are compared, so two spans with the same start sort as equal whatever
            // their ends.
            return x.StartingPointFt.CompareTo(y.StartingPointFt);
        }
    }
}
