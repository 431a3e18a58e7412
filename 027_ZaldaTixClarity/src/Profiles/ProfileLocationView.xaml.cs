/*
 * Code-behind for the profile location view. It only loads the XAML-defined layout, leaving
 * behaviour to the markup and its data context.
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
    /// Interaction logic for ProfileLocationView.xaml
    /// </summary>
    public partial class ProfileLocationView : UserControl
    {
        public ProfileLocationView()
        {
            InitializeComponent();
        }
    }
}
