/*
 * Models distance calibration runs and summarises them. Each HorizontalCalibrationRun converts its
 * inputs to feet and miles per hour and derives a factor of pulses times divisor per foot.
 * HorizontalCalibrationRecord keeps a list of runs and reports the mean and population standard
 * deviation of those factors. It gives each either over every run or only over runs whose
 * UsedInAverage flag, true by default, is set.
 */
using Analysis.Statistics;
using System;
using System.Collections.Generic;
using UnitsLib;


namespace FenveDor
{
    public class HorizontalCalibrationRun
    {
        /// <param name="Distance">distance in feet if IsEnglish is true, distance in meters otherwise</param>
        public HorizontalCalibrationRun(DateTime TimeOfCal, double Distance, double AvgSpeed, bool IsEnglish, double Pulses, int Divisor)
        {
            CalibrationDivisor = Divisor;
            // Metric distance is converted to feet and km/h speed to mph, so every derived value
            // below works in US units.
            DistanceFeet = IsEnglish ? Distance : Distance * Conversions.METERS_TO_FEET;
            AverageSpeedMPH = IsEnglish ? AvgSpeed : UnitConverter.Convert(AvgSpeed, SpeedUnits.KilometersPerHour, SpeedUnits.MilesPerHour);
            PulseCount = Pulses;
            this.TimeStamp = TimeOfCal;
            // SpeedString formats AvgSpeed as passed in, so for metric runs it shows km/h even
            // though AverageSpeedMPH holds mph.
            SpeedString = String.Format("{0:N2}", AvgSpeed);
        }
        /// <summary>
        /// Clearing this flag removes the run from the Selected mean and standard deviation but not
        /// from the All ones.
        /// </summary>
        public bool UsedInAverage { get; set; } = true;

        public DateTime TimeStamp { get; private set; }
        public int CalibrationDivisor { get; private set; } = 1;
        public double DistanceMeter { get => DistanceFeet * Conversions.FEET_TO_METERS; }
        public double DistanceFeet { get; private set; } = 528;
        public double AverageSpeedMPH { get; private set; } = double.NaN;
        public double AverageSpeedKmH { get => UnitConverter.Convert(AverageSpeedMPH, SpeedUnits.MilesPerHour, SpeedUnits.KilometersPerHour); }
        public double PulseCount { get; private set; } = 2000;
        public string SpeedString { get; private set; } = "--.-";

        //BASED ON USA UNITS
        public double HorizontalCalibrationFactor { get => ((PulseCount * CalibrationDivisor) / DistanceFeet); }
        /// <summary>
        /// The factor above is pulses times divisor per foot: 2000 pulses with divisor 4 over 528
        /// ft give about 15.15.
        /// </summary>
        public string PulseCountString { get => String.Format("{0:#0}", PulseCount); }
        public string HorizontalCalibrationFactorString { get => String.Format("{0:#0.00}", HorizontalCalibrationFactor); }
        /// <summary>
        /// HH formats the hour on a 24-hour clock.
        /// </summary>
        public string TimeString { get => TimeStamp.ToString("HH:mm:ss"); }
    }
    public class HorizontalCalibrationRecord
    {
        public List<HorizontalCalibrationRun> Runs = new List<HorizontalCalibrationRun>();
        
        public String FrontLeft { get; set; }
        public String FrontRight { get; set; }
        public String RearLeft { get; set; }
        public String RearRight { get; set; }

        
        public HorizontalCalibrationRecord()
        {
            Runs = new List<HorizontalCalibrationRun>();
            FrontLeft = "";
            FrontRight = "";
            RearLeft = "";
            RearRight = "";
        }
        /// <summary>
        /// Mean factor of the runs with UsedInAverage set, or 0 when none are selected. Runs with
        /// factors 15 and 16 plus a third deselected run give 15.5.
        /// </summary>
        public double HorizontalCalibrationFactorSelected
        {
            get
            {

                int totalSelected = 0;
                double totalFactor = 0;
                foreach (HorizontalCalibrationRun horizontalCalibrationRun in Runs)
                {
                    if (horizontalCalibrationRun.UsedInAverage)
                    {
                        totalSelected++;
                        totalFactor = totalFactor + horizontalCalibrationRun.HorizontalCalibrationFactor;
                    }
                }
                if (totalSelected > 0)
                {
                    return (totalFactor / totalSelected);
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Same mean over every run, ignoring the flag; it is 0 when Runs is empty.
        /// </summary>
        public double HorizontalCalibrationFactorAll
        {
            get
            {

                int totalSelected = 0;
                double totalFactor = 0;
                foreach (HorizontalCalibrationRun horizontalCalibrationRun in Runs)
                {
                    totalSelected++;
                    totalFactor = totalFactor + horizontalCalibrationRun.HorizontalCalibrationFactor;

                }
                if (totalSelected > 0)
                {
                    return (totalFactor / totalSelected);
                }
                else
                {
                    return 0;
                }
            }
        }

        /// <summary>
        /// Population standard deviation (not sample) of the selected runs' factors.
        /// </summary>
        public double StandardDeviationSelected
        {
            get
            {
                List<double> factors = new List<double>();
                foreach (HorizontalCalibrationRun horizontalCalibrationRun in Runs)
                {
                    if (horizontalCalibrationRun.UsedInAverage)
                    {
                        factors.Add(horizontalCalibrationRun.HorizontalCalibrationFactor);
                    }
                }
                return StandardDeviation.PopulationStandardDeviation(factors.ToArray());
            }
        }
        /// <summary>
        /// Population standard deviation over every run, selected or not.
        /// </summary>
        public double StandardDeviationAll
        {
            get
            {
                List<double> factors = new List<double>();
                foreach (HorizontalCalibrationRun horizontalCalibrationRun in Runs)
                {
                    factors.Add(horizontalCalibrationRun.HorizontalCalibrationFactor);
                }
                return StandardDeviation.PopulationStandardDeviation(factors.ToArray());
            }
        }


    }
}
