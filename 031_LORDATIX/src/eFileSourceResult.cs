/*
 * Outcome of reading from a file source; Undefined is the zero default.
 */
namespace LORDATIX
{
	public enum eFileSourceResult
	{
		Undefined,
		Success,
		Failed,
		Canceled,
		NotFound,
	}
}
