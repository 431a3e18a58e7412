using CommunityToolkit.Mvvm.ComponentModel;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses;
using ZaldaTix.Common.Analyses.CW;
using System.Linq;
using LORDATIX.Profiles;
using ZaldaTix.Languages;

namespace ZaldaTix.WinForms.Analyses.CW
{
    /// <summary>
    /// A view model for the inputs of the curling and warping analysis.
    /// </summary>
    public class CurlWarpInputsVM : ObservableObject
    {
        #region Fields (13)

        private string? _kValue;
        private string? _kValueLabel;
        private string? _pccModulus;
        private string? _pccModulusLabel;
        private string? _JointWindow;
        private string? _JointWindowLabel;
        private string? _pccPoissonsRatio;
        private string? _pccPoissonsRatioLabel;
        private string? _pccThickness;
        private string? _pccThicknessLabel;
        private string? _includeJointsInLeaveOutsLabel;
        private bool _includeJointsInLeaveOuts;

        #endregion Fields

        #region Constructors (1)

        /// <summary>
        /// Create a new instance of the <see cref="CurlWarpInputsVM"/> class.
        /// </summary>
        /// <param name="analysis">The analysis model.</param>
        public CurlWarpInputsVM(Common.Analyses.CW.Analysis analysis)
        {
            Model = analysis;

            // The selector shows available files, interval and section but hides individual
            // profiles, because selection works per file.
            ProfileSelector = new ProfileSelectorVM();
            ProfileSelector.ShowAvailable = true;
            ProfileSelector.ShowInterval = true;
            ProfileSelector.ShowSection = true;
            ProfileSelector.ShowProfiles = false;

            // The fields are filled from the model at construction, so the view starts with the
            // stored values and unit labels.
            Refresh();
        }

        #endregion Constructors

        #region Properties (15)

        private bool IsLoading { get; set; } = false;

        /// <summary>
        /// Gets the joint window analysis input.
        /// </summary>
        public string? JointWindow
        {
            get
            {
                return _JointWindow;
            }
            set
            {
                if (SetProperty(ref _JointWindow, value))
                {
                    // While Refresh is copying model values into these fields, the write back to
                    // the model is suppressed so loading never alters the model.
                    if (IsLoading) return;
                    // Text that fails to parse stays in the box but leaves the model value
                    // unchanged. Parsing uses the current culture, as does the ToString that fills
                    // the box.
                    if (float.TryParse(value, out var newValue))
                    {
                        Model.JointWindow.SetValue(newValue);
                    }
                }
            }
        }

        public string? JointWindowLabel
        {
            get
            {
                return _JointWindowLabel;
            }
            set
            {
                SetProperty(ref _JointWindowLabel, value);
            }
        }

        /// <summary>
        /// Gets the model.
        /// </summary>
        public Common.Analyses.CW.Analysis Model { get; }

        /// <summary>
        /// Gets the profile selector view model.
        /// </summary>
        public ProfileSelectorVM? ProfileSelector { get; }

        /// <summary>
        /// Gets the slab k-value parameter.
        /// </summary>
        public string? KValue
        {
            get
            {
                return _kValue;
            }
            set
            {
                if (SetProperty(ref _kValue, value))
                {
                    if (IsLoading) return;
                    if (float.TryParse(value, out var newValue))
                        Model.KValue.SetValue(newValue);
                }
            }
        }

        /// <summary>
        /// Gets the k-value parameter label.
        /// </summary>
        public string? KValueLabel
        {
            get
            {
                return _kValueLabel;
            }
            set
            {
                SetProperty(ref _kValueLabel, value);
            }
        }

        /// <summary>
        /// Gets the PCC modulus parameter.
        /// </summary>
        public string? PccModulus
        {
            get
            {
                return _pccModulus;
            }
            set
            {
                if (SetProperty(ref _pccModulus, value))
                {
                    if (IsLoading) return;

                    if(float.TryParse(value, out var newValue))
                        Model.PccModulus.SetValue(newValue);
                }
            }
        }

        /// <summary>
        /// Gets the PCC modulus parameter label.
        /// </summary>
        public string? PccModulusLabel
        {
            get
            {
                return _pccModulusLabel;
            }
            set
            {
                SetProperty(ref _pccModulusLabel, value);
            }
        }

        /// <summary>
        /// Gets the PCC Poissons ratio parameter.
        /// </summary>
        public string? PccPoissonsRatio
        {
            get
            {
                return _pccPoissonsRatio;
            }
            set
            {
                if (SetProperty(ref _pccPoissonsRatio, value))
                {
                    if (IsLoading) return;

                    if (float.TryParse(value, out var newValue))
                        Model.PccPoissonsRatio.SetValue(newValue);
                }
            }
        }

        /// <summary>
        /// Gets the PCC Poissons ratio parameter label.
        /// </summary>
        public string? PccPoissonsRatioLabel
        {
            get
            {
                return _pccPoissonsRatioLabel;
            }
            set
            {
                SetProperty(ref _pccPoissonsRatioLabel, value);
            }
        }

        /// <summary>
        /// Gets the PCC thickness parameter.
        /// </summary>
        public string? PccThickness
        {
            get
            {
                return _pccThickness;
            }
            set
            {
                if (SetProperty(ref _pccThickness, value))
                {
                    if (IsLoading) return;

                    if(float.TryParse(value, out var newValue))
                        Model.PccThickness.SetValue(newValue);
                }
            }
        }

        /// <summary>
        /// Gets the PCC thickness parameter label.
        /// </summary>
        public string? PccThicknessLabel
        {
            get
            {
                return _pccThicknessLabel;
            }
            set
            {
                SetProperty(ref _pccThicknessLabel, value);
            }
        }

        /// <summary>
        /// Get the include joints in leave outs control label.
        /// </summary>
        public string? IncludeJointsInLeaveOutsLabel
        {
            get
            {
                return _includeJointsInLeaveOutsLabel;
            }
            set
            {
                SetProperty(ref _includeJointsInLeaveOutsLabel, value);
            }
        }

        /// <summary>
        /// Get the include joints in leave outs control value.
        /// </summary>
        public bool IncludeJointsInLeaveOuts
        {
            get
            {
                return _includeJointsInLeaveOuts;
            }
            set
            {
                if (SetProperty(ref _includeJointsInLeaveOuts, value))
                {
                    if (IsLoading) return;
                    Model.IncludeJointsInLeaveOuts.SetValue(value);
                }
            }
        }
        #endregion Properties

        #region Methods (4)

        // Public Methods (3) 

        /// <summary>
        /// Add a selected file and section to the model.
        /// </summary>
        /// <param name="fileKey">The data file key.</param>
        /// <param name="sectionKey">The section key.</param>
        public void AddSelection(string fileKey, string sectionKey)
        {
            // Each file can be selected only once; a repeated add is ignored even if the section
            // key differs.
            if (Model.SelectedProfiles.ContainsFile(fileKey))
            {
                return;
            }

            // The profile key is left empty because the analysis works on a file and section
            // rather than a single profile.
            var item = new SelectedProfile(fileKey, "");
            item.SectionKey.SetValue(sectionKey);
            Model.SelectedProfiles.Add(item);
        }

        /// <summary>
        /// Clear the data file selection list.
        /// </summary>
        public void ClearSelections()
        {
            Model.SelectedProfiles.Clear();
        }

        /// <summary>
        /// Remove a selected file from the list.
        /// </summary>
        /// <param name="fileKey">The file key.</param>
        public void RemoveSelection(string fileKey)
        {
            Model.SelectedProfiles.Remove(fileKey);
        }

        // Internal Methods (1) 

        internal void Refresh()
        {
            // IsLoading must be cleared at the end; if any model read throws, it stays set and
            // later edits are no longer written to the model.
            IsLoading = true;

            JointWindow = Model.JointWindow.ToString();
            // Labels append the model unit in parentheses; Poisson's ratio has no unit, so its
            // label is the plain string.
            JointWindowLabel = $"{Strings.JointWindow} ({Model.JointWindow.Unit})";

            KValue = Model.KValue.ToString();
            KValueLabel = $"{Strings.KValue} ({Model.KValue.Unit})";

            PccModulus = Model.PccModulus.ToString();
            PccModulusLabel = $"{Strings.PccModulus} ({Model.PccModulus.Unit})";

            PccPoissonsRatio = Model.PccPoissonsRatio.ToString();
            PccPoissonsRatioLabel = Strings.PccPoissonsRatio;

            PccThickness = Model.PccThickness.ToString();
            PccThicknessLabel = $"{Strings.PccThickness} ({Model.PccThickness.Unit})";

            // The bool setter also checks IsLoading, so this assignment only updates the view.
            IncludeJointsInLeaveOuts = Model.IncludeJointsInLeaveOuts.GetValue();
            IncludeJointsInLeaveOutsLabel = Strings.IncludeJointsInLeaveOuts;

            IsLoading = false;
        }
        #endregion Methods
    }
}
