/*
 * Screener view model that joins the analysis model to the data files. Its commands select every
 * data file with its default section, clear the selection, or run the Analyzer and refresh the
 * results view. Each StateChanged from the model validates it again and raises Validated, so
 * listeners can read fresh validation messages. Analyze can run only while the model has no
 * validation messages and no file or profile results.
 */
using System;
using System.Windows.Input;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using ZaldaTix.Common.Analyses.Screener;
using ZaldaTix.Languages;
using LORDATIX.Profiles;

namespace ZaldaTix.WinForms.Analyses.Screener
{
    public class MainVM : ObservableObject
    {
        public ZaldaTix.Common.Analyses.Screener.Analysis Model { get;  }
        private DataFileCollection DataFiles { get; }
        public InputsVM InputsVM { get; }

        public event EventHandler Validated;


        public string AnalyzeLabel { get; }
        public string NavigateLabel { get; }

        private string _title;
        public string Title
        {
            get => _title;
            set => SetProperty(ref _title, value);
        }

        public bool HasResults
        {
            // Computed on each read from the model; no change event is raised for it, so views
            // must read it again after Analyze or Refresh.
            get => Model.ProfileResults.Count > 0;
        }

        public ResultsViewModel ResultsVM { get; private set; }

        public ICommand ClearSelectedProfilesCommand { get; }
        private void ClearSelectedProfiles()
        {
            InputsVM.ClearSelections();
        }

        public ICommand SelectAllProfilesCommand { get; }
        private void SelectAllProfiles()
        {
            foreach ( DataFile dataFile in DataFiles )
            {
                // AddSelection skips files that are already selected, so running this after a
                // partial selection adds only the missing files.
                InputsVM.AddSelection(dataFile.Key.GetValue(), dataFile.DefaultSectionKey.GetValue());
            }
        }

        public ICommand AnalyzeCommand { get; }
        private void Analyze()
        {
            new Analyzer().Analyze(Model, DataFiles);
            ResultsVM.Refresh();
        }
        private bool CanAnalyze()
        {
            // Any leftover result also disables the command: for example, one profile result from
            // an earlier run keeps Analyze off even with no validation messages.
            return ( Model.ValidationMessages.Count == 0 ) && ( Model.FileResults.Count == 0 ) && ( Model.ProfileResults.Count == 0 );
        }


        public MainVM( ZaldaTix.Common.Analyses.Screener.Analysis analysis, DataFileCollection files)
        {
            Model = analysis;
            DataFiles = files;
            InputsVM = new(Model);
            ResultsVM = new(files, analysis);
            AnalyzeCommand = new RelayCommand(Analyze, CanAnalyze);
            SelectAllProfilesCommand = new RelayCommand(SelectAllProfiles);
            ClearSelectedProfilesCommand = new RelayCommand(ClearSelectedProfiles);
            AnalyzeLabel = Strings.Analyze;
            NavigateLabel = Strings.Navigate;
            Title = Strings.AnalysisScreener;
            // Validation runs once before the model handler is attached; Validated fires here
            // before any outside code can subscribe, so a view should read the state itself after
            // construction.
            Validate();
            Model.StateChanged += Model_StateChanged;
        }

        private void Model_StateChanged(object sender, EventArgs e)
        {
            Validate();
        }

        public void Refresh()
        {
            ResultsVM.Refresh();
        }

        private void Validate()
        {
            // The model is validated before Validated is raised, so handlers see the new messages.
            Model.Validate();
            Validated?.Invoke(this, EventArgs.Empty);
        }
    }
}
