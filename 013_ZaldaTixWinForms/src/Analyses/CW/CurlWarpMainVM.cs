/*
 * Coordinates a Curl and Warp analysis screen. It holds the analysis model and the data files,
 * shows the inputs view first, and builds gradient and ride-quality views from the model's profile
 * results once Analyze runs. Navigation commands swap SelectedContent, and each real change of it
 * rewrites Title. The model's StateChanged event triggers revalidation, and once the results are
 * empty it drops the result views and returns to the inputs. Validated is raised after every
 * validation so listeners can re-read the model's messages.
 */
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Common;
using ZaldaTix.Common.Analyses.CW;
using ZaldaTix.Reports.Analyses.CW;
using ZaldaTix.Languages;
using System;
using System.Windows.Input;
using LORDATIX.Profiles;
using LORDATIX.UI.Win;

namespace ZaldaTix.WinForms.Analyses.CW
{
    /// <summary>
    /// View model for Curl and Warp analysis.
    /// </summary>
    public class CurlWarpMainVM : ObservableObject
    {
        private string _title;
        private object _selectedContent;
        #region Constructors

        public CurlWarpMainVM(ZaldaTix.Common.Analyses.CW.Analysis analysis, DataFileCollection files)
        {
            Model = analysis;
            DataFiles = files;

            // The inputs view is the only view that exists from the start; the result views stay
            // null until Analyze has run.
            InputsVM = new CurlWarpInputsVM(Model);
            SelectedContent = InputsVM;

            SelectNavInputsCommand = new RelayCommand(SelectNavInputs);
            SelectNavGradientsCommand = new RelayCommand(SelectNavGradients);
            SelectNavRideQualityCommand = new RelayCommand(SelectNavRideQuality);
            AnalyzeCommand = new RelayCommand(Analyze, CanAnalyze);
            SelectAllProfilesCommand = new RelayCommand(SelectAllProfiles);
            ClearSelectedProfilesCommand = new RelayCommand(ClearSelectedProfiles);

            AnalyzeLabel = Strings.Analyze;
            NavigateLabel = Strings.Navigate;

            // No handler can be attached to Validated yet, so this first call only brings the
            // model's validation messages up to date for the first CanAnalyze check.
            Validate();

            // Subscribed last, after InputsVM exists, because the handler assigns it back to
            // SelectedContent.
            Model.StateChanged += Model_StateChanged;
        }

        #endregion Constructors
        #region Events

        public event EventHandler Validated;

        #endregion

        #region Properties

        public ZaldaTix.Common.Analyses.CW.Analysis Model { get; }

        private DataFileCollection DataFiles { get; }

        public CurlWarpInputsVM InputsVM { get; }

        public GradientsVM GradientsVM { get; private set; }

        public RideQualityVM RideQualityVM { get; private set; }

        public string AnalyzeLabel { get; }

        public string NavigateLabel { get; }

        public string Title
        {
            get { return _title; }
            set
            {
                SetProperty(ref _title, value);
            }
        }

        /// <summary>
        /// True once the analysis has produced at least one profile result.
        /// </summary>
        public bool HasResults => Model.ProfileResults.Count > 0;

        #endregion

        #region Commands

        public ICommand ClearSelectedProfilesCommand { get; }

        private void ClearSelectedProfiles()
        {
            InputsVM.ClearSelections();
        }

        public ICommand SelectAllProfilesCommand { get; }

        private void SelectAllProfiles()
        {
            foreach (DataFile file in DataFiles)
            {
                // Each file is added with its default section, and the same pairs are passed again
                // each time the command runs.
                InputsVM.AddSelection(file.Key.GetValue(), file.DefaultSectionKey.GetValue());
            }
        }

        public ICommand SelectNavInputsCommand { get; }

        private void SelectNavInputs()
        {
            SelectedContent = InputsVM;
        }

        public ICommand SelectNavGradientsCommand { get; }

        private void SelectNavGradients()
        {
            // Before Analyze has run, GradientsVM is null, so SelectedContent becomes null and the
            // title falls back to the plain analysis name.
            SelectedContent = GradientsVM;
        }

        public ICommand SelectNavRideQualityCommand { get; }

        private void SelectNavRideQuality()
        {
            SelectedContent = RideQualityVM;
        }

        public ICommand AnalyzeCommand { get; }

        private void Analyze()
        {
            // The result views are built from Model.ProfileResults after the analyzer has run,
            // using the current unit information; ride quality uses the IRI index. SelectedContent
            // is not changed, so the screen stays where it was until a navigation command runs.
            new Analyzer().Analyze(Model, DataFiles);

            GradientsVM = new GradientsVM(DataFiles, Model.ProfileResults, Model.UnitInfo);
            RideQualityVM = new RideQualityVM(DataFiles, RideQualityIndex.IRI, Model.ProfileResults, Model.UnitInfo);
        }

        /// <summary>
        /// Both conditions must hold, so a second run needs the model's results emptied first.
        /// </summary>
        private bool CanAnalyze()
        {
            return Model.ValidationMessages.Count == 0 && Model.ProfileResults.Count == 0;
        }

        public object SelectedContent
        {
            get { return _selectedContent; }
            set
            {
                // SetProperty returns false when the value is unchanged, so the title is rewritten
                // only on a real switch.
                if (SetProperty(ref _selectedContent, value))
                {
                    UpdateTitle();
                }
            }
        }

        #endregion

        #region Methods

        private void Model_StateChanged(object sender, EventArgs e)
        {
            Validate();
            // When the results are empty, the result views are discarded and the inputs are shown,
            // which also resets the title through SelectedContent.
            if (Model.ProfileResults.Count == 0)
            {
                GradientsVM = null;
                RideQualityVM = null;
                SelectedContent = InputsVM;
            }
        }

        private void UpdateTitle()
        {
            switch (SelectedContent)
            {
                case CurlWarpInputsVM _:
                    Title = Strings.AnalysisCW + ": " + Strings.Inputs;
                    break;
                case GradientsVM _:
                    Title = Strings.AnalysisCW + ": " + Strings.Results;
                    break;
                case RideQualityVM _:
                    Title = Strings.AnalysisCW + ": Ride Quality";
                    break;
                default:
                    Title = Strings.AnalysisCW;
                    break;
            }
        }

        /// <summary>
        /// Only the inputs view and, if present, the gradient view are refreshed; the ride-quality
        /// view keeps the units it was built with.
        /// </summary>
        public void Refresh()
        {
            InputsVM.Refresh();
            GradientsVM?.Refresh(Model.UnitInfo);
        }

        private void Validate()
        {
            Model.Validate();
            Validated?.Invoke(this, EventArgs.Empty);
        }

        #endregion
    }
}
