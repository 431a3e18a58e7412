/*
 * Wraps one Grinder model for editing as text. The name and the four numeric settings are kept as
 * the strings the user typed. Each setter pushes a parsed value into the model, recomputes IsValid
 * and raises PropertyChanged. The constructor fills the strings from the model through those same
 * setters, then builds display labels, most of which carry the model's unit.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using LORDATIX.Profiles;
using LORDATIX.UI.Win;
using ZaldaTix.Common.Analyses.Grinding;
using LORDATIX.Properties;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms
{
    public sealed class GrinderVM : ObservableObject
    {
        /// <summary>
        /// Raw text as entered. It may hold input that does not parse, in which case the model
        /// keeps its last parsed value.
        /// </summary>
        private string _headPosition = "";
        private string _shortCutoffWavelength = "";
        private string _tandemSpread = "";
        private string _wheelbase = "";
        private string _name = "";

        public Grinder Model { get; private set; }
        public string HeadPositionName { get; private set; } = "";
        public string ShortCutoffWavelengthName { get; private set; } = "";
        public string TandemSpreadName { get; private set; } = "";
        public string WheelbaseName { get; private set; } = "";

        public string HeadPosition
        {
            get => _headPosition;
            set
            {
                _headPosition = value;
                // float.TryParse uses the current culture, so "1,5" parses under a comma-decimal
                // culture but not under an invariant one. A failed parse leaves the model value
                // unchanged, while Validate turns IsValid false.
                if (float.TryParse(value, out var floatValue))
                {
                    Model.HeadPosition.SetValue(floatValue);
                }
                Validate();
                OnPropertyChanged(nameof(HeadPosition));
            }
        }
        public string ShortCutoffWavelength
        {
            get => _shortCutoffWavelength;
            set
            {
                _shortCutoffWavelength = value;
                if (float.TryParse(value, out var floatValue))
                {
                    Model.ShortWavelengthCutoff.SetValue(floatValue);
                }
                Validate();
                OnPropertyChanged(nameof(ShortCutoffWavelength));
            }
        }
        public string TandemSpread
        {
            get => _tandemSpread;
            set
            {
                _tandemSpread = value;
                if (float.TryParse(value, out var floatValue))
                {
                    Model.TandemSpread.SetValue(floatValue);
                }
                Validate();
                OnPropertyChanged(nameof(TandemSpread));
            }
        }
        public string Wheelbase
        {
            get => _wheelbase;
            set
            {
                _wheelbase = value;
                if (float.TryParse(value, out var floatValue))
                {
                    Model.Wheelbase.SetValue(floatValue);
                }
                Validate();
                OnPropertyChanged(nameof(Wheelbase));
            }
        }
        public string Name
        {
            get => _name;
            set
            {
                _name = value;
                // Unlike the numeric setters, the name reaches the model even when empty; Validate
                // is what marks an empty name as invalid.
                Model.Name.SetValue(value);
                Validate();
                OnPropertyChanged(nameof(Name));
            }
        }

        public bool IsValid { get; private set; }

        public GrinderVM(Grinder grinder)
        {
            // With a null grinder the constructor returns at once, leaving Model null, IsValid
            // false and every label empty.
            if (grinder == null)
            {
                return;
            }
            Model = grinder;
            // Each assignment runs its setter, so every model value goes through ToString and
            // TryParse back into the model. IsValid is only final after the last assignment and
            // the Validate call below.
            Name = Model.Name.GetValue();
            HeadPosition = Model.HeadPosition.ToString();
            ShortCutoffWavelength = Model.ShortWavelengthCutoff.ToString();
            TandemSpread = Model.TandemSpread.ToString();
            Wheelbase = Model.Wheelbase.ToString();
            Validate();
            HeadPositionName = Strings.HeadPosition;
            // Each label is the localized caption followed by the unit in parentheses; the head
            // position label has no unit.
            WheelbaseName = $"{Strings.Wheelbase} ({Model.Wheelbase.Unit})";
            TandemSpreadName = $"{Strings.TandemSpread} ({Model.TandemSpread.Unit})";
            ShortCutoffWavelengthName = $"{Strings.ShortCutoffWavelength} ({Model.ShortWavelengthCutoff.Unit})";
        }

        private void Validate()
        {
            // A null or empty name makes valid false, and the && chain then skips the remaining
            // parses. All five checks must pass for IsValid to be true.
            var valid = Name?.Length > 0;
            valid = valid && float.TryParse(HeadPosition, out var _);
            valid = valid && float.TryParse(ShortCutoffWavelength, out var _);
            valid = valid && float.TryParse(TandemSpread, out var _);
            valid = valid && float.TryParse(Wheelbase, out var _);
            IsValid = valid;
        }

        public override string ToString()
        {
            return Name;
        }

    }
}
