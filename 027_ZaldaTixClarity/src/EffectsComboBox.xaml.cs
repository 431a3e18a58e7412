using ZaldaTix.Clarity.Effects;
using System.Windows;
using System.Windows.Controls;

namespace ZaldaTix.Clarity
{
    /// <summary>
    /// Interaction logic for EffectsComboBox.xaml
    /// </summary>
    public partial class EffectsComboBox : UserControl
    {
        /// <summary>
        /// Control for choosing an image effect; its behaviour comes from the XAML markup.
        /// </summary>
        public EffectsComboBox()
        {
            InitializeComponent();
        }
    }


    /// <summary>
    /// Provides functionality used to populate combo box with a list of effects.
    /// </summary>
    public class ImageEffectsCollection : List<ImageEffect>
    {
       
    }

    /// <summary>
    /// Holds no members, so any effect construction has to happen somewhere other than this class.
    /// </summary>
    public class EffectsFactory
    {
    }
}
