using System;
using System.Xml.Serialization;

using System.Runtime.Serialization.Formatters.Binary;

namespace FenveDor
{
    /// <summary>
    /// Per-unit scale factors. Each field gives the physical amount that an integer value of 1
    /// stands for. The class has no constructor, so every factor starts at 0.0 until it is
    /// assigned.
    /// </summary>
    public class Scaling
    {
        // represents integer values in this unit
        private UnitsLib.LengthUnits _Units;
        // the horizontal distance represented by unit integer 1
        private double _horizontalScaling;
        // the vertical distance represented by unit integer 1
        private double _verticalScaling;
        // the vertical distance by the velocity is scaled by 655
        private double _velocityScaling;

        /// <summary>
        /// Plain pass-through properties with no validation. Zero or negative factors are stored as
        /// given.
        /// </summary>
        public UnitsLib.LengthUnits Units { get { return _Units; } set { this._Units = value; } }
        public double HorizontalScaling { get { return _horizontalScaling; } set { this._horizontalScaling = value; } }
        public double VerticalScaling { get { return _verticalScaling; } set { this._verticalScaling = value; } }
        public double VelocityScaling { get { return _velocityScaling; } set { this._velocityScaling = value; } }
    }

    /// <summary>
    /// A lat long and speed measurement class.
    /// </summary>
    [Serializable()]
    public class Speed
    {
        // double precision is good to within a few feet at the ends of the earth and better by factors of 2 for
        // every swing around the sun that we get closer to equator
        public double Location;     // GPS location is typically stored as degrees of latitude
        /// <summary>
        /// The name fixes the unit at miles per hour. The kilometre-per-hour samples need
        /// converting before they are stored here.
        /// </summary>
        public double SpeedMPH;     // speed over ground is typically stored as miles/per hour

        /// <summary>
        /// Arguments are stored unchanged, with no range check on either value.
        /// </summary>
        public Speed(double location, double speed)
        {
            Location = location;
            SpeedMPH = speed;
        }
    }
}
