using System.ComponentModel;
using System.Windows;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// Interaction logic for MainView.xaml: the main window, placed where it was last closed, with
    /// the intensity and range images kept at the same zoom and scroll position.
    /// </summary>
    internal partial class MainView : Window
    {
        private readonly IWindowManagerFactory _windowManagerFactory;
        private readonly ISettingsManager _settingsManager;

        public MainView(MainViewModel viewModel, IWindowManagerFactory windowManagerFactory, ISettingsManager settingsManager)
        {
            InitializeComponent();
            DataContext = viewModel;
            _windowManagerFactory = windowManagerFactory;
            _settingsManager = settingsManager;

            IntensityView.ScaleFactorChanged += (s, e) => CopyScaleFactor(RangeView, e.ScaleFactor);
            RangeView.ScaleFactorChanged += (s, e) => CopyScaleFactor(IntensityView, e.ScaleFactor);
            IntensityView.ScrollChanged += (s, e) => { RangeView.ScrollToHorizontalOffset(e.HorizontalOffset); RangeView.ScrollToVerticalOffset(e.VerticalOffset); };
            RangeView.ScrollChanged += (s, e) => { IntensityView.ScrollToHorizontalOffset(e.HorizontalOffset); IntensityView.ScrollToVerticalOffset(e.VerticalOffset); };
        }

        private static void CopyScaleFactor(Imaging.ImageViewerView view, double scaleFactor)
        {
            if (view.DataContext is Imaging.ImageViewerViewModel viewModel)
            {
                viewModel.ScaleFactor = scaleFactor;
            }
        }

        /// <summary>
        /// The handle exists from here on, so the saved placement can be restored before the window shows.
        /// </summary>
        protected override void OnSourceInitialized(EventArgs e)
        {
            base.OnSourceInitialized(e);
            WindowPlacement? placement = _settingsManager.Settings.View.MainWindowPlacement;
            if (placement is not null)
            {
                _windowManagerFactory.Create(this).RestorePlacement(placement);
            }
        }

        /// <summary>
        /// Keeps the placement in the view settings, which App saves at exit.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            base.OnClosing(e);
            if (_windowManagerFactory.Create(this).GetPlacement(out WindowPlacement placement))
            {
                _settingsManager.Settings.View.MainWindowPlacement = placement;
            }
        }

        private void About_Click(object sender, RoutedEventArgs e)
        {
            new AboutView { Owner = this }.ShowDialog();
        }
    }
}
