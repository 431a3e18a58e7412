using System.Windows.Controls;

namespace ZaldaTix.Clarity
{
	/// <summary>
	/// Interaction logic for PropertiesView.xaml
	/// </summary>
	public partial class PropertiesView : UserControl
	{
		/// <summary>
		/// Code-behind only loads the XAML; display comes from binding to PropertiesViewModel.
		/// </summary>
		public PropertiesView()
		{
			InitializeComponent();
		}
	}
}
