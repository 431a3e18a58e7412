/*
 * Lets an item supply the key that a keyed collection indexes it by.
 */
namespace LORDATIX.Collections
{
	public interface IKey<T>
	{
		T Key { get; }
	}
}
