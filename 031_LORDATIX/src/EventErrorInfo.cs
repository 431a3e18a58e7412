/*
 * Declares an event delegate whose sender parameter has a specific type.
 */
using System;

namespace LORDATIX
{
	[Serializable]
	public delegate void GenericEventHandler<TSender, TEventArgs>(TSender sender, TEventArgs e) where TEventArgs : EventArgs;
}
