/*
 * Keeps a position along a profile in two linked forms, a sample index and a distance in a chosen
 * unit, and holds them in step. Setting either one recomputes the other through the unit
 * conversion, and each distance change is written to the shared ScaleOptions so it can be saved.
 * The constructor restores the saved unit and position from those options.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Clarity.Model.Options;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{
    public class DistanceCalculator : ObservableObject
    {
        private float _distanceIndex;
        private float _distance;
        private UnitId _distanceUnit;

        private readonly float _interval;
        private readonly UnitId _intervalUnit;
        private readonly UnitConversion _unitConversion;
        private readonly ScaleOptions _options;

        public float DistanceIndex
        {
            get => _distanceIndex;
            set
            {
                // SetProperty returns false when the value is unchanged, which ends the loop
                // between the two setters. With a 0.5 m interval and millimeters as the unit,
                // index 4 gives 4 × 0.5 = 2 m, which is 2000 mm. Index is then worked out from
                // 2000 mm as 2 m / 0.5 = 4, which is unchanged, so the setters stop.
                if (SetProperty(ref _distanceIndex, value))
                {
                    Distance = CalculateDistance();
                }
            }
        }

        public float Distance
        {
            get => _distance;
            set
            {
                if (SetProperty(ref _distance, value))
                {
                    // The shared options object receives every accepted distance, so the position
                    // is kept even when the index does not change.
                    _options.Position = value;
                    DistanceIndex = CalculateIndex();
                }
            }
        }

        public UnitId DistanceUnit
        {
            get => _distanceUnit;
            set
            {
                // Changing the unit stores it in the options but does not recompute Distance or
                // DistanceIndex; the next recomputation uses the new unit.
                if (_distanceUnit != value)
                {
                    _distanceUnit = value;
                    _options.PositionUnit = value;
                }
            }
        }

        public DistanceCalculator(
            UnitConversion unitConversion,
            float interval,
            UnitId intervalUnit,
            ScaleOptions profileOptions)
        {
            _unitConversion = unitConversion;
            _interval = interval;
            _intervalUnit = intervalUnit;
            _options = profileOptions;

            // DistanceUnit is set before Distance, so the index is worked out in the saved unit.
            DistanceUnit = _options.PositionUnit;
            Distance = _options.Position;
        }

        private float CalculateDistance()
        {
            float intervalDistance = DistanceIndex * _interval;
            _unitConversion.Convert(intervalDistance, out float outDistance, _intervalUnit, DistanceUnit);
            return outDistance;
        }

        private float CalculateIndex()
        {
            // A zero interval would divide by zero, so the index becomes NaN.
            if (_interval == 0f)
            {
                return float.NaN;
            }

            _unitConversion.Convert(Distance, out float intervalDistance, DistanceUnit, _intervalUnit);
            return intervalDistance / _interval;
        }
    }
}
