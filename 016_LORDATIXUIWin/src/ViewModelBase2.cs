using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace LORDATIX.UI.Win
{
	/// <summary>
	/// Implements observable properties for use in MVVm context
	/// </summary>
	public abstract class ViewModelBase2 : ObservableObject, INotifyDataErrorInfo
	{

		#region Events

		/// <summary>
		/// Signals Control to refresh error provider
		/// </summary>
		public event EventHandler<DataErrorsChangedEventArgs> ErrorsChanged;

		#endregion

		/// <summary>
		/// Holds errors
		/// </summary>
		Dictionary<string, System.Collections.ObjectModel.Collection<string>> Errors { get; }
		/// <summary>
		/// Returns True if any errors
		/// </summary>
		public bool HasErrors => Errors.Any( a => a.Value.Count > 0 );

		#region CONSTRUCTION

		/// <summary>
		/// 
		/// </summary>
		protected ViewModelBase2() : this( 4 )
		{

		}

		/// <summary>
		/// </summary>
		/// <param name="aErrorCapacity"></param>
		/// <remarks></remarks>
		protected ViewModelBase2( int aErrorCapacity )
		{
			// The capacity only sizes the dictionary initially; more properties can still be
			// added.
			Errors = new Dictionary<string, System.Collections.ObjectModel.Collection<string>>( aErrorCapacity );
		}


		#endregion

		/// <summary>
		/// Gets or sets state for binding of Ready flag that drives hourglass display
		/// </summary>
		/// <value></value>
		/// <returns></returns>
		/// <remarks></remarks>
		protected bool Ready { get; set; } = true;

		#region Errors

		/// <summary>
		/// Call when there is an error
		/// </summary>
		/// <param name="propertyName"></param>
		/// <remarks></remarks>
		protected void OnErrorsChanged( string propertyName )
		{
			// Raised after the list has changed, so handlers see the new state.
			ErrorsChanged?.Invoke( this, new DataErrorsChangedEventArgs( propertyName ) );
		}
		/// <summary>
		/// Returns collection o rerrors
		/// </summary>
		/// <param name="propertyName"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		public IEnumerable GetErrors( string propertyName )
		{
			// A null or empty name returns errors stored under "", meaning errors for the whole
			// object. Returns null when no entry exists.
			if( string.IsNullOrEmpty( propertyName ) )
			{
				Errors.TryGetValue( "", out var errors );
				return errors;
			}
			else
			{
				Errors.TryGetValue( propertyName, out var errors );
				return errors;
			}
		}

		/// <summary>
		/// Verifies that Error does not already exist and adds to collection of erros for property
		/// </summary>
		/// <param name="aText"></param>
		/// <param name="aPropertyName"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		protected bool AddError( string aText, [CallerMemberName] string aPropertyName = "" )
		{
			var lbAdded = false;
			// The list is created on the first error and kept even after it empties. HasErrors
			// only counts lists that are not empty.
			if( !Errors.TryGetValue( aPropertyName, out var loErrors ) )
			{
				loErrors = new System.Collections.ObjectModel.Collection<string>();
				Errors.Add( aPropertyName, loErrors );
			}
			// Duplicate text is ignored and raises no event.
			if( !loErrors.Contains( aText ) )
			{
				loErrors.Add( aText );
				OnErrorsChanged( aPropertyName );
				lbAdded = true;
			}
			return lbAdded;
		}


		/// <summary>
		/// Verifies that Error exists and removes from collection of erros for property
		/// </summary>
		/// <param name="aText"></param>
		/// <param name="aPropertyName"></param>
		/// <returns></returns>
		/// <remarks></remarks>
		protected bool RemoveError( string aText, [CallerMemberName] string aPropertyName = "" )
		{
			var lbRemoved = false;
			if( Errors.TryGetValue( aPropertyName, out var loErrors ) )
			{
				// Removes the first matching text only. Missing text returns false and raises no
				// event.
				if( loErrors.Remove( aText ) )
				{
					OnErrorsChanged( aPropertyName );
					lbRemoved = true;
				}
			}
			return lbRemoved;
		}


		#endregion
	}
}
