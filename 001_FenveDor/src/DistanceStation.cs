using System;
using System.Collections.Generic;
using System.Linq;
using UnitsLib;

namespace FenveDor
{

    /// <summary>
    /// A station equation is a mathematical equation that converts
    /// a distance measurement to station units.
    /// </summary>
    /// <remarks>
    /// The interval of the station equation implies inaccuracies of the distance
    /// with respect to the true station.
    /// <example>
    /// Stationing units of 100 m and distance units of 1 m is not accurate for
    /// distances within (-50,50) m range. This can cause determination issues
    /// for inches measurement units.
    /// </example>
    /// </remarks>
    [Serializable]
    public class DistanceStation
    {
        private List<StationEquation> _equations;

        /// <summary>
        /// Gets the station <see cref="StationEquation"/>s.
        /// </summary>
        /// <value>The station <see cref="StationEquation"/> array.</value>
        public StationEquation[] Equations
        {
            get { return _equations.ToArray(); }
        }

        private double _totalFeet = double.NaN;

        /// <summary>
        /// Gets the total feet.
        /// </summary>
        /// <value>The total feet.</value>
        public double TotalFeet
        {
            get
            {
                if (!double.IsNaN(_totalFeet))
                    return _totalFeet;

                return 0.0;
            }
        }

        public DistanceStation(StationEquation equation, double totalFeet)
        {
            _totalFeet = Math.Round(totalFeet, 2);
            _equations = new List<StationEquation>();

            _equations.Add(equation);
        }

        public DistanceStation(StationEquation[] equations, double totalFeet)
        {
            _totalFeet = Math.Round(totalFeet, 2);
            _equations = new List<StationEquation>(equations.OrderBy(x => x.DistanceZeroFeet));
        }

        /// <summary>
        /// Adds the <see cref="StationEquation"/> equation.
        /// </summary>
        /// <param name="eq">Equation.</param>
        public void AddStationEquation(StationEquation eq)
        {
            _equations.Add(eq);
        }

        /// <summary>
        /// Convert distance distance stationing units.
        /// Example: 10.1 miles = 10+28100
        /// </summary>
        /// <param name="DistanceFromBegin">Distance from beginning of location (i.e. start
        /// of data file).</param>
        /// <param name="DistanceUnits">Distance stationing units (i.e. miles, kilometers,
        /// feet, inches, etc.
        /// </param>
        /// <param name="Decimals">
        /// The digits precision of the floating point station, from 0 to 1.
        /// Example: 5.1234 yields 3 decimals: "5+123".
        /// Use -1 for no rounding and default station number format (i.e. "5.1234").
        /// </param>
        /// <param name="Direction">The data direction.</param>
        /// <returns>Station string.</returns>
        public string DistanceToStation(double DistanceFromBegin, LengthUnits DistanceUnits,
                                        AnalysisDirection Direction, int Decimals = -1)
        {
            if (Direction == AnalysisDirection.Reverse && !double.IsNaN(_totalFeet))
            {
                DistanceFromBegin = UnitConverter.Convert(_totalFeet, LengthUnits.Feet, DistanceUnits) - DistanceFromBegin;

                if (Decimals >= 0)
                    DistanceFromBegin = roundDown(DistanceFromBegin, Decimals);
            }

            return GetEquationForDistance(DistanceFromBegin, DistanceUnits).DistanceToStation(DistanceFromBegin, DistanceUnits, Decimals);
        }


        /// <summary>
        /// Converts distance distance stationing units.
        /// Example: 150 inches = 0+150.00
        /// </summary>
        /// <param name="DistanceFromBegin">Distance from beginning of location.</param>
        /// <param name="DistanceUnits">Distance stationing units (i.e. inches).</param>
        /// <param name="OutputUnits">Output station units.</param>
        /// <param name="Decimals">
        /// The digits precision of the floating point station, from 0 to 1.
        /// Example: 5.1234 yields 3 decimals: "5+123".
        /// Use -1 for no rounding and default station number format (i.e. "5.1234").
        /// </param>
        /// <param name="Direction">The data direction.</param>
        /// <returns>Station string.</returns>
        public string DistanceToStation(double DistanceFromBegin, LengthUnits DistanceUnits,
                                        StationUnits OutputUnits,
                                        AnalysisDirection Direction, int Decimals = -1)
        {
            if (Direction == AnalysisDirection.Reverse && !double.IsNaN(_totalFeet))
            {
                DistanceFromBegin = UnitConverter.Convert(_totalFeet, LengthUnits.Feet, DistanceUnits) - DistanceFromBegin;

                if (Decimals >= 0)
                    DistanceFromBegin = roundDown(DistanceFromBegin, Decimals);
            }

            return GetEquationForDistance(DistanceFromBegin, DistanceUnits).DistanceToStation(DistanceFromBegin, DistanceUnits, OutputUnits, Decimals);
        }

        public StationEquation GetEquationForDistance(double distanceFromZero, LengthUnits units)
        {
            var init = _equations[0];
            double distFeet = UnitConverter.Convert(distanceFromZero, units, LengthUnits.Feet);
            distFeet = Math.Round(distFeet, 2);

            for (int i = _equations.Count - 1; i >= 0; i--)
                if (distFeet >= _equations[i].FeetFromZero)
                    return _equations[i];

            return init;
        }

        /// <summary>
        /// Rounds the value.
        /// https://stackoverflow.com/questions/3393539/truncate-floating-decimal
        /// </summary>
        /// <param name="i">Input value.</param>
        /// <param name="decimalPlaces">Decimals of precision to round to.</param>
        /// <returns>Rounded value.</returns>
        private double roundDown(double i, int decimalPlaces)
        {
            i = Math.Round(i, decimalPlaces +1);
            double strength = Math.Pow(10.0, decimalPlaces);
            return Math.Floor(i * strength) / strength;
        }
    }
}
