using System.ComponentModel;
using System.Windows;

namespace ZaldaTix.Wpf.Charts
{
    /// <summary>
    /// A View class thant manage the print setup dialog
    /// </summary>
    public partial class PrintSetupView : Window
    {
        readonly PrintSetupViewModel _viewModel;

        /// <summary>
        /// The PrintSetupView constructor.
        /// </summary>
        public PrintSetupView(PrintSetupViewModel viewModel)
        {
            InitializeComponent();
            _viewModel = viewModel;
            DataContext = _viewModel;
            // The dialog closes when the view model raises DialogResult, so Accept can end the
            // dialog without knowing about the window.
            _viewModel.PropertyChanged += ViewModelPropertyChanged;
        }

        void ViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == "DialogResult")
            {
                // Setting DialogResult on a Window closes it; this only works while the window was
                // opened with ShowDialog.
                DialogResult = _viewModel.DialogResult;
            }
        }

        /// <summary>
        /// The action to take when the cancel button click event is invoked.
        /// </summary>
        /// <param name="sender">The object the invoked the call.</param>
        /// <param name="e">The RoutedEventArgs associated with the button cLick event.</param>
        void Button_Click(object sender, RoutedEventArgs e)
        {
            // Cancel closes without calling Accept, so the model keeps its earlier settings.
            DialogResult = false;
        }

        /// <summary>
        /// Handles the page setup button's click event
        /// </summary>
        /// <param name="sender">The object the invoked the call.</param>
        /// <param name="e">The RoutedEventArgs associated with the button cLick event.</param>
        void PageSetup_Click(object sender, RoutedEventArgs e)
        {
            // Page setup goes through the injected manager so the view model can be given a
            // different dialog implementation.
            _viewModel.DialogManager.ShowPageSetupDialog();
        }
    }
}
