/*
 * Holds one profile error as a numeric type code and a location, both settable with no checks.
 */
using System;

namespace FenveDor
{
	[Serializable]
	public class ProfileError
	{
		#region Locals
		private ushort _Type;
		private double _Location;
		#endregion
	
		#region Public Methods

		public ushort Type
		{
			get
			{
				return _Type;
			}
			set
			{
				_Type = value;
			}
		}
		public double Location
		{
			get
			{
				return _Location;
			}
			set
			{
				_Location = value;
			}
        
		}
		#endregion
	}
}
