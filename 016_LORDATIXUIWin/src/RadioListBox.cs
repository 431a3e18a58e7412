using System.Windows;
using System.Windows.Controls;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Provides additional control over the way items are rendered.
	/// </summary>
	public class RadioListBox : ListBox
	{
		static RadioListBox()
		{
			// Points the default style key at this type so a theme style keyed to RadioListBox
			// applies instead of the ListBox style.
			DefaultStyleKeyProperty.OverrideMetadata(typeof(RadioListBox), new FrameworkPropertyMetadata(typeof(RadioListBox)));
		}
	}
}
