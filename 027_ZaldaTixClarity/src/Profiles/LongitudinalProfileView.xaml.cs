/*
 * Code-behind for the longitudinal profile view. It only loads the XAML-defined layout; behaviour
 * comes from the markup and its bound data context.
 */
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Windows;
using System.Windows.Automation;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media.Animation;

namespace ZaldaTix.Clarity.Profiles
{
    /// <summary>
    /// Interaction logic for LongitudinalProfileView.xaml
    /// </summary>
    public partial class LongitudinalProfileView : UserControl
    {
        public LongitudinalProfileView()
        {
            InitializeComponent();
        }
    }
}
