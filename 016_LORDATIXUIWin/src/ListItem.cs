using System;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Represents an item in a comboBox or Listbox that can sort with both numeric and alpha sorting
	/// </summary>
	/// <typeparam name="T"></typeparam>
	/// <remarks></remarks>
	public class ListItem<T> : ObservableObject, IComparable
	{

		#region Public properties

		/// <summary>
		/// Gets or sets an arbitrary value to store with the text
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public T Value { get; }

		/// <summary>
		/// Starts empty so Text is never null unless null is assigned.
		/// </summary>
		private string mText = "";
		/// <summary>
		/// Gets or sets the plain text value of the item
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public string Text { get => mText; set => SetProperty( ref mText, value ); }

		/// <summary>
		/// Gets or sets group for use in a list box
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		public string Group { get; set; } = "";

		#endregion
		/// <summary>
		/// Instantiates a new instance of ListItem
		/// </summary>
		/// <param name="asText"></param>
		/// <param name="aoValue"></param>
		/// <remarks></remarks>
		public ListItem( string asText, T aoValue )
		{
			Text = asText;
			// Value has no setter, so it is fixed here for the item's lifetime.
			Value = aoValue;
		}

		#region INTERFACES
		/// <summary>
		/// Returns the item text to enable interface to native comboBox control
		/// </summary>
		/// <returns></returns>
		/// <remarks></remarks>
		public override string ToString()
		{
			return Text;
		}

		/// <summary>
		/// Sorts based on Text
		/// </summary>
		/// <param name="obj"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public int CompareTo( object obj )
		{
			// Null sorts before any item, following the IComparable convention.
			if( obj == null )
			{
				return 1;
			}

			if( obj is ListItem<T> compareItem )
			{
				// Ordinal and case-insensitive, so "apple" equals "Apple", and "10" sorts before
				// "9" because characters are compared one by one.
				return string.Compare( Text, compareItem.Text, StringComparison.OrdinalIgnoreCase );
			}
			else
			{
				// Items with a different type argument also land here, e.g. ListItem<int> compared
				// with ListItem<string>.
				throw new ArgumentException( "Object is wrong type." );
			}
		}

		#endregion
	}
}
