using System;
using System.Windows;
using System.Windows.Data;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Converts a <see langword="bool"/> value to its negation.
	/// </summary>
	[ValueConversion( typeof( bool ), typeof( bool ) )]
	public sealed class InverseBooleanConverter : BaseConverter, IValueConverter
	{

		#region Methods

		/// <summary></summary>
		/// <param name="value"></param>
		/// <param name="targetType"></param>
		/// <param name="parameter"></param>
		/// <param name="culture"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public object Convert( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
		{
			// make it very forgiving to use in element binding scenarios

			if( targetType == typeof( bool? ) )
			{
				// A null value with a nullable target returns true.
				if( value == null )
				{
					// interpret "no value" as false, then invert, so "not unspecified" is true
					// that way it fit right into visibility scenarios
					return true;
				}
				// A value that is not a bool throws InvalidCastException when unboxed.
				return !( bool )value;
			}
			else
			{
				if( targetType == typeof( bool ) )
				{
					// For a plain bool target, a null value cannot be unboxed and throws.
					return !( bool )value;
				}
				else
				{
					// Any other target type, such as Visibility, throws.
					throw new InvalidOperationException( "The target must be a boolean" );
				}
			}

		}

		/// <summary></summary>
		/// <param name="value"></param>
		/// <param name="targetType"></param>
		/// <param name="parameter"></param>
		/// <param name="culture"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public object ConvertBack( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
		{
			// One-way only; two-way bindings throw on write-back.
			throw new NotSupportedException();
		}


		/// <summary></summary>
		/// <param name="serviceProvider"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public override object ProvideValue( IServiceProvider serviceProvider )
		{
			// Returns itself so the converter can be used inline in markup without a resource
			// entry.
			return this;
		}

		#endregion
	}
}
