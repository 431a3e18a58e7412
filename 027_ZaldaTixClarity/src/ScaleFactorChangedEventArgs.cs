/*
 * Carries the new scale factor to handlers of a scale-factor change event.
 */
using System;

namespace ZaldaTix.Clarity
{
	public class ScaleFactorChangedEventArgs : EventArgs
	{
		public double ScaleFactor { get; }

		public ScaleFactorChangedEventArgs(double scaleFactor)
		{
			ScaleFactor = scaleFactor;
		}
	}
}
