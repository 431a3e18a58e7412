/*
 * Holds seven independent boolean flags for a profile selector. Each flag raises PropertyChanged
 * through SetProperty only when its value actually changes, so bound controls refresh only on a
 * real change. All flags start false.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace ZaldaTix.WinForms
{
    public class ProfileSelectorVM : ObservableObject
    {
        private bool _showInterval;
        private bool _showAvailable;
        private bool _showProfiles;
        private bool _showBasis;
        private bool _showSection;
        private bool _showRun;
        private bool _showFilter;

        /// <summary>
        /// Setting a flag to its current value raises no notification; setting it true and then
        /// false raises two.
        /// </summary>
        public bool ShowInterval
        {
            get => _showInterval;
            set => SetProperty(ref _showInterval, value);
        }
        public bool ShowAvailable
        {
            get => _showAvailable;
            set => SetProperty(ref _showAvailable, value);
        }
        public bool ShowProfiles
        {
            get => _showProfiles;
            set => SetProperty(ref _showProfiles, value);
        }
        public bool ShowBasis
        {
            get => _showBasis;
            set => SetProperty(ref _showBasis, value);
        }
        public bool ShowSection
        {
            get => _showSection;
            set => SetProperty(ref _showSection, value);
        }
        public bool ShowRun
        {
            get => _showRun;
            set => SetProperty(ref _showRun, value);
        }
        public bool ShowFilter
        {
            get => _showFilter;
            set => SetProperty(ref _showFilter, value);
        }
    }
}
