/*
 * Code-behind for a profile chart view bound to a ProfileChartViewModel. It adds Ctrl+left-drag
 * zooming and keeps a typed reference to the data context so that the keyboard + and − keys change
 * the view model's zoom. The arrow keys pan the chart, and each axis's label precision is set from
 * its current major step.
 */
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media.Animation;
using Telerik.Windows.Controls.ChartView;

namespace ZaldaTix.Clarity.Profiles
{
    /// <summary>
    /// Interaction logic for ProfileView.xaml
    /// </summary>
    public partial class ProfileView : UserControl
    {
        /// <summary>
        /// Reassigned on every DataContext change. It is null before the first change, which the
        /// key handler tolerates with ?.
        /// </summary>
        private ProfileChartViewModel _viewModel = null!;

        public ProfileView()
        {
            InitializeComponent();

            // Adds to the existing drag-to-zoom combinations, so Ctrl plus a left drag also zooms.
            ChartKeyCombination keys = new ChartKeyCombination();
            keys.Keys.Add(System.Windows.Input.Key.LeftCtrl);
            keys.MouseButtons.Add(System.Windows.Input.MouseButton.Left);
            PanAndZoomBehavior.DragToZoomKeyCombinations.Add(keys);
            DataContextChanged += ProfileV_DataContextChanged;
        }

        private void ProfileV_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // A direct cast: a data context of another type throws here, while a null data context
            // leaves the field null.
            _viewModel = (ProfileChartViewModel)DataContext;
        }

        private void LinearAxis_ActualMajorStepChanged(object? sender, EventArgs e)
        {
            LinearAxis axis = (LinearAxis)sender!;
            // Reformatting on every step change keeps labels as precise as the spacing. For
            // example, a step of 0.05 gives "f2" and a step of 250 gives "f0".
            axis.LabelFormat = LabelFormatFromMajorStep(axis.ActualMajorStep);
        }

        // More precise than the default axis labels which are generated to fit available space.
        private static string LabelFormatFromMajorStep(double step)
        {
            return step switch
            {
                < 0.0001 => "f5",
                < 0.001 => "f4",
                < 0.01 => "f3",
                < 0.1 => "f2",
                < 1 => "f1",
                _ => "f0"
            };
        }

        private void Chart_KeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Add:
                    e.Handled = true;
                    _viewModel?.ZoomIn();
                    break;
                case Key.Subtract:
                    e.Handled = true;
                    _viewModel?.ZoomOut();
                    break;
                case Key.Left:
                    e.Handled = true;
                    // Each arrow press moves the pan offset by 100. Left raises X and Up raises Y,
                    // so opposite keys undo each other.
                    Chart.PanOffset = new Point(Chart.PanOffset.X + 100, Chart.PanOffset.Y);
                    break;
                case Key.Right:
                    e.Handled = true;
                    Chart.PanOffset = new Point(Chart.PanOffset.X - 100, Chart.PanOffset.Y);
                    break;
                case Key.Down:
                    e.Handled = true;
                    Chart.PanOffset = new Point(Chart.PanOffset.X, Chart.PanOffset.Y - 100);
                    break;
                case Key.Up:
                    e.Handled = true;
                    Chart.PanOffset = new Point(Chart.PanOffset.X, Chart.PanOffset.Y + 100);
                    break;
            }
        }

        private void Chart_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Fix issue where drag zoom leaves chart focused but no longer receives KeyDown events.
            if (!Chart.IsFocused)
            {
                Chart.Focus();
            }
        }
    }
}
