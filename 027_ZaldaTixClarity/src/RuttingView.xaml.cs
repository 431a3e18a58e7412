using System.Windows.Controls;

namespace ZaldaTix.Clarity
{
	/// <summary>
	/// Interaction logic for RuttingView.xaml
	/// </summary>
	public partial class RuttingView : UserControl
	{
		/// <summary>
		/// Code-behind only loads the XAML; display comes from binding to RuttingViewModel.
		/// </summary>
		public RuttingView()
		{
			InitializeComponent();
		}
	}
}
