/*
 * Drives the print setup dialog: two flags choose one of two strategy view models, the chosen
 * one's IsValid changes refresh the accept command, and Accept writes the choice into the
 * PrintSetupModel before raising DialogResult. The constructor builds both strategy view models
 * over the model's sub-models, then replays the model's flags so a strategy gets selected.
 * AcceptCommand must exist before that replay, because the SelectedStrategy setter notifies it.
 */
using System.ComponentModel;
using ZaldaTix.Languages;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;

namespace ZaldaTix.Wpf.Charts
{
    public class PrintSetupViewModel : ObservableObject
    {
        private bool _dialogResult;
        private bool _scaleByPageCount;
        private bool _scaleByPageSize;
        private PrintStrategyViewModel _selectedStrategy;
        private readonly PrintStrategyViewModel _byPageCountVM;
        private readonly PrintStrategyViewModel _byPageSizeVM;
        private string _xAxisTitle;
        private string _yAxisTitle;

        public IPrintDialogManager DialogManager { get; }

        /// <summary>
        /// The view watches PropertyChanged for this name and copies the value to its window's
        /// DialogResult, which closes the dialog.
        /// </summary>
        public bool DialogResult
        {
            get { return _dialogResult; }
            set { SetProperty(ref _dialogResult, value); }
        }

        public bool ScaleByPageCount
        {
            get { return _scaleByPageCount; }
            // Only a change to true selects a strategy; clearing the flag keeps the current
            // selection, so switching away happens through the other flag's setter.
            set
            {
                if (SetProperty(ref _scaleByPageCount, value))
                {
                    if (ScaleByPageCount)
                    {
                        SelectedStrategy = _byPageCountVM;
                    }
                }
            }
        }

        public bool ScaleByPageSize
        {
            get { return _scaleByPageSize; }
            set
            {
                if (SetProperty(ref _scaleByPageSize, value))
                {
                    if (ScaleByPageSize)
                    {
                        SelectedStrategy = _byPageSizeVM;
                    }
                }
            }
        }

        public PrintStrategyViewModel SelectedStrategy
        {
            get { return _selectedStrategy; }
            set
            {
                // The outgoing strategy is unhooked before the swap, so only the current one can
                // refresh the accept command.
                if (_selectedStrategy != null)
                {
                    _selectedStrategy.PropertyChanged -= SelectedStrategy_PropertyChanged;
                }

                SetProperty(ref _selectedStrategy, value);

                if (_selectedStrategy != null)
                {
                    _selectedStrategy.PropertyChanged += SelectedStrategy_PropertyChanged;
                }

                // Re-queries CanAccept, since the new strategy's IsValid may differ from the old
                // one's.
                AcceptCommand.NotifyCanExecuteChanged();
            }
        }

        public string XAxisTitle
        {
            get { return _xAxisTitle; }
            set
            {
                _xAxisTitle = value;
                // The page-size captions follow the axis title, e.g. "Time" gives "Time per page".
                _byPageSizeVM.HorizontalCaption = _xAxisTitle + " per page";
            }
        }

        public string YAxisTitle
        {
            get { return _yAxisTitle; }
            set
            {
                _yAxisTitle = value;
                _byPageSizeVM.VerticalCaption = _yAxisTitle + " per page";
            }
        }

        /// <summary>
        /// The command to invoke when the accept button is clicked on the view
        /// </summary>
        public RelayCommand AcceptCommand { get; }

        /// <summary>
        /// Updates the model based on the user's page selection and closes
        /// the window in an accepted state.
        /// </summary>
        public void Accept()
        {
            // The flags are copied first, then the chosen strategy writes its own values into its
            // sub-model; DialogResult is set last so the view closes only after the model is
            // updated.
            _model.ScaleByPageCount = ScaleByPageCount;
            _model.ScaleByPageSize = ScaleByPageSize;
            SelectedStrategy.UpdateModel();
            DialogResult = true;
        }

        /// <summary>
        /// Determines if the user can accept the current settings
        /// </summary>
        public bool CanAccept()
        {
            return SelectedStrategy.IsValid;
        }

        readonly PrintSetupModel _model;

        /// <summary>
        /// Constructor for the PrintSetupViewModel
        /// </summary>
        /// <param name="model">The model associated with this View Model</param>
        public PrintSetupViewModel(PrintSetupModel model, IPrintDialogManager dialogManager)
        {
            _model = model;
            DialogManager = dialogManager;
            AcceptCommand = new RelayCommand(Accept, CanAccept);
            // Both page counts are reset to 1 before the page-count view model is created over
            // that sub-model.
            _model.PrintByPageCountModel.HorizontalPageCount = 1;
            _model.PrintByPageCountModel.VerticalPageCount = 1;
            _byPageCountVM = new PrintByPageCountViewModel(_model.PrintByPageCountModel);
            _byPageCountVM.HorizontalCaption = Strings.HorizontalPages;
            _byPageCountVM.VerticalCaption = Strings.VerticalPages;
            _byPageSizeVM = new PrintByPageSizeViewModel(_model.PrintByPageSizeModel);
            // If the model has both flags set, the page-size strategy ends up selected because it
            // is assigned last.
            ScaleByPageCount = _model.ScaleByPageCount;
            ScaleByPageSize = _model.ScaleByPageSize;
        }

        void SelectedStrategy_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // The match is by name, so renaming IsValid would stop the accept button from being
            // enabled or disabled.
            if (e.PropertyName == "IsValid")
            {
                AcceptCommand.NotifyCanExecuteChanged();
            }
        }
    }
}
