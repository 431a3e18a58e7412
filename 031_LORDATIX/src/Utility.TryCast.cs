namespace LORDATIX;

public sealed partial class Utility
{
	/// <summary>
	/// Attempts to cast the specified obj.
	/// </summary>
	/// <typeparam name="T"></typeparam>
	/// <param name="obj">The obj.</param>
	/// <param name="result">The result.</param>
	/// <returns></returns>
	public static bool TryCast<T>(object obj, out T result)
	{
		// A null obj always fails, even when T is a reference or nullable type.
		if (obj is T)
		{
			result = (T)obj;
			return true;
		}

		result = default(T);
		return false;
	}
}
