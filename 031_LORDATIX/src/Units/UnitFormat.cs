/*
 * Choices for writing a unit: a short or long name, bare or in parentheses.
 */
namespace LORDATIX.Units
{
	public enum UnitFormat
	{
		Undefined,

		ShortNameNone,

		ShortNameParantheses,

		ShortNameSpaceAndParantheses,

		LongNameNone,

		LongNameParantheses,

		LongNameSpaceAndParantheses
	}
}
