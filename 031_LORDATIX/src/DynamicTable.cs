using System.Collections.Generic;

namespace LORDATIX
{
    /// <summary>
    /// <see cref="SortedList{Int32, String}"/> that is dynamic only with respect to the keys, or ids, of the list and
    /// includes methods for adding and removing strings without the need to specify the associated ids.&#10;
    /// All strings that are added to the lists will be given a unique positive ID.&#10;
    /// Duplicate strings are not added again, instead the id associated with the existing string is returned.&#10;
    /// Searching for a string is case-sensitive.
    /// </summary>
    public sealed class DynamicTable : SortedList<int, string>
    {
        /// <summary>
        /// The id of this <see cref="DynamicTable"/>.
        /// </summary>
        public int ID { get; }

        /// <summary>
        /// Initializes a new instance with the default initial capacity, and
        /// the specified unique identifier.
        /// </summary>
        /// <param name="aiID">Any valid integer.</param>
        public DynamicTable(int aiID) => ID = aiID;

        /// <summary>
        ///     Adds the given string as a value.
        /// </summary>
        /// <returns>
        /// The unique identifier assigned to the specified string. If the given string has already been added as a value,
        /// this method will return the associated existing key. A returned value of -1 means no free identifier was found.
        /// </returns>
        public int Add(string asText)
        {
            // An existing value returns its key, so a duplicate never gets a second id. The lookup
            // is a linear, case-sensitive scan of the values.
            var liIndex = KeyOf(asText);
            if (liIndex == -1)
            {
                // Takes the lowest positive key not in use, so ids freed by Remove are handed out
                // again. With keys 1, 2 and 4 present, the next id is 3. Ids start at 1 and are
                // never 0 or negative.
                for (liIndex = 1; liIndex <= int.MaxValue; liIndex++)
                {
                    if (!ContainsKey(liIndex))
                    {
                        Add(liIndex, asText);
                        return liIndex;
                    }
                }
                return -1;
            }
            return liIndex;
        }

        /// <summary>
        /// Removes the specified item from this list if the item exists.
        /// </summary>
        /// <param name="asValue">Case-sensitive string to remove.</param>
        public void Remove(string asValue)
        {
            // Removes by value, not by key. Only the first match goes, but values added through
            // Add(string) are unique.
            var liIndex = IndexOfValue(asValue);
            if (liIndex != -1) RemoveAt(liIndex);
        }

        /// <summary>
        /// Returns the identifier of the specified <paramref name="asValue"/> (case-sensitive) if
        /// found in the table or -1 if not.
        /// </summary>
        public int KeyOf(string asValue)
        {
            var liIndex = IndexOfValue(asValue);
            // Maps the list position to its key. A missing value keeps -1.
            if (liIndex != -1) liIndex = Keys[liIndex];
            return liIndex;
        }
    }
}
