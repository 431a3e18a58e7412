/*
 * Holds a Joint together with editable location, note type and spacing values. SetProperty raises
 * PropertyChanged only when a value actually changes. These values live in the view model's own
 * fields, apart from Joint.
 */
using System.Globalization;
using CommunityToolkit.Mvvm.ComponentModel;
using LORDATIX.Profiles;
using LORDATIX.UI.Win;

namespace ZaldaTix.WinForms
{
    public class JointVM : ObservableObject
    {
        #region --  Constructor --

        public JointVM(Joint joint)
        {
            Joint = joint;
        }
        #endregion

        #region --  Model  --

        internal Joint Joint { get; }
        #endregion

        #region --  Properties  --

        private double _location;
        private ListItem<eJointNote> _type;
        private double _spacing;

        public double Location
        {
            get => _location;
            set => SetProperty(ref _location, value);
        }
        public ListItem<eJointNote> Type
        {
            get => _type;
            set => SetProperty(ref _type, value);
        }
        public double Spacing
        {
            get => _spacing;
            set => SetProperty(ref _spacing, value);
        }
        #endregion

        #region --  ToString  --
        public override string ToString()
        {
            // Formatted with the current culture, so a location of 2.5 shows as "2,5" under a
            // comma-decimal culture.
            return Location.ToString(CultureInfo.CurrentCulture);
        }
        #endregion
    }
}
