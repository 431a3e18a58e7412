/*
 * Pairs a target unit with a .NET numeric format string; the default is general format "g".
 */
using LORDATIX.Units;

namespace ZaldaTix.Clarity.Model
{	
	public class DataFormat
	{
		public UnitId Unit { get; set; }
		public string FormatString { get; set; } = "g";
	}
}
