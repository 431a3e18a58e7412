/*
 * Links a length in sample steps to a scaled length in the interval's unit, keeping the two in
 * step and writing the scaled value and unit to the shared ScaleOptions. The constructor restores
 * the saved position by converting it from its saved unit. GetScaledLength and SetScaledLength let
 * callers read and write that scaled length in any other unit.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Clarity.Model.Options;
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{
    public class Scale : ObservableObject
    {
        private float _length;
        private float _scaledLength;

        private readonly float _interval;
        private readonly ScaleOptions _options;
        private readonly UnitConversion _unitConversion;

        public float Length
        {
            get => _length;
            set
            {
                // The loop between setters ends when SetProperty sees no change. With an interval
                // of 2.5, Length 4 gives ScaledLength 10, and 10 / 2.5 = 4 leaves Length as it
                // was.
                if (SetProperty(ref _length, value))
                {
                    ScaledLength = value * _interval;
                }
            }
        }

        public float ScaledLength
        {
            get => _scaledLength;
            set
            {
                if (SetProperty(ref _scaledLength, value))
                {
                    _options.Position = value;
                    // The position is always saved in the scale's own unit, replacing whatever
                    // unit it was loaded in.
                    _options.PositionUnit = Unit;
                    // A zero interval would divide by zero, so the length falls back to 0.
                    Length = _interval == 0 ? 0 : value / _interval;
                }
            }
        }

        public UnitId Unit { get; }

        public Scale(
            float interval,
            UnitId intervalUnit,
            ScaleOptions scaleOptions,
            UnitConversion unitConversion)
        {
            _interval = interval;
            Unit = intervalUnit;
            _options = scaleOptions;
            _unitConversion = unitConversion;

            // If the saved unit cannot be converted, for example when none was set, ScaledLength
            // stays at 0 and the options are not touched.
            SetScaledLength(_options.Position, _options.PositionUnit);
        }

        public float GetScaledLength(UnitId unit)
        {
            if (_unitConversion.Convert(ScaledLength, out float result, Unit, unit))
            {
                return result;
            }
            // NaN marks a unit the converter could not handle, so callers must check for it rather
            // than treat it as a length.
            return float.NaN;
        }

        public bool SetScaledLength(float value, UnitId unit)
        {
            // The value is converted into the scale's own unit, so 1 m set on a millimeter scale
            // stores 1000. On failure nothing changes and false is returned.
            bool result = _unitConversion.Convert(value, out float origValue, unit, Unit);
            if (result)
            {
                ScaledLength = origValue;
            }
            return result;
        }
    }
}
