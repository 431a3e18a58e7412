using System.Windows.Controls;

namespace ZaldaTix.Wpf.Charts
{
    /// <summary>
    /// Represents a UserControl used to manage print strategies
    /// </summary>
    public partial class PrintStrategyView : UserControl
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public PrintStrategyView()
        {
            // Loads the XAML layout; the data context comes from the parent dialog.
            InitializeComponent();
        }
    }
}
