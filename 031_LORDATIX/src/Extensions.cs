using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

// Common

namespace LORDATIX

{
    // -----------------------------------------------------------------------------------

    // Extensions
    /// <summary>
    /// Helper routines for common tasks.
    /// </summary>

    public static class Extensions
    {
        #region String Extensions

        // -----------------------------------------------------------------------------------

        // IsNotEmpty

        /// <summary>
        /// An extension method to facilitate determining if the specified string is null or empty.
        /// </summary>
        /// <param name="asText">The string to examine.</param>
        /// <returns>true if the specified string is not null or empty; otherwise false.</returns>
        public static bool IsNotEmpty(this String asText)
        {
            // Null and "" count as empty; a string of only whitespace does not.
            return !String.IsNullOrEmpty(asText);
        }
        #endregion

        #region Double Extensions

        // -----------------------------------------------------------------------------------

        // IsValid

        /// <summary>
        /// An extension method of type double to determine if the specified object is valid, or rather 
        /// does not have NaN (Not a Number) or Infinity as values.
        /// </summary>
        /// <param name="afValue">Value of type double to examine.</param>
        /// <returns>true if the object is valid; otherwise false.</returns>
        public static Boolean IsValid(this Double afValue)
        {
            // NaN and both infinities are invalid. MaxValue, MinValue and Epsilon pass.
            return !(Double.IsInfinity(afValue) || Double.IsNaN(afValue));
        }
        #endregion

        #region Single Extensions

        // -----------------------------------------------------------------------------------

        // IsValid

        /// <summary>
        /// An extension method of type Single (float) to determine if the specified object is valid, or rather 
        /// does not have NaN (Not a Number) or Infinity as values.
        /// </summary>
        /// <param name="afValue">Value of type Single (float) to examine.</param>
        /// <returns>true if the object is valid; otherwise false.</returns>
        public static Boolean IsValid(this Single afValue)
        {
            // Same rule as the double overload: NaN and both infinities fail, every finite value
            // passes.
            return !(Single.IsInfinity(afValue) || Single.IsNaN(afValue));
        }

        #endregion Single Extensions

        #region Drawing

        // -----------------------------------------------------------------------------------

        // ToABGR
        /// <summary>
        /// An extension method of type <see cref="System.Drawing.Color"/> that determines and returns the 32-bit 
        /// value representation of this instance of a color.
        /// </summary>
        /// <param name="aoValue">Instance of a <see cref="System.Drawing.Color"/> to convert to as 32-bit color.</param>
        /// <remarks>This is primarily used for D3D structures.</remarks>
        public static Int32 ToABGR(this Color aoValue)
        {
            // Bytes are packed A, B, G, R from high to low, with red and blue in the opposite
            // places from Color.ToArgb. Opaque red (A 255, R 255) gives 0xFF0000FF. An alpha above
            // 127 sets the sign bit, so the result is negative.
            return ((Int32) aoValue.A << 24) + ((Int32) aoValue.B << 16) + ((Int32) aoValue.G << 8) + ((Int32) aoValue.R);
        }
        #endregion

        #region String Extensions

        // -----------------------------------------------------------------------------------

        // Substring
        /// <summary>
        /// An extension method of type <see cref="System.String"/> that determines and returns a string whose
        /// characters are a substring of the specified instance of a string.
        /// </summary>
        /// <param name="asValue">Instance of a <see cref="System.String"/> to get as substring.</param>
        /// <param name="aiStartIndex">The zero-based start index.</param>
        /// <param name="aiStopIndex">The zero-based end index.</param>
        public static String SubstringByIndexes(this String asValue, Int32 aiStartIndex, Int32 aiStopIndex) => asValue.Substring(aiStartIndex, aiStopIndex - aiStartIndex + 1);

        #endregion

        #region Array Extensions

        // -----------------------------------------------------------------------------------

        // None
        /// <summary>
        /// An extension method of <see cref="IEnumerable{T}"/>  that determines and returns whether
        /// the sequence contains no elements.
        /// </summary>
        /// <param name="source">Enumeration of type <see cref="IEnumerable{T}"/> to examine.</param>
        /// <typeparam name="T">The .NET type.</typeparam>
        /// <returns><see cref="Boolean"/> indicating whether the specified source contains no elements.</returns>
        public static Boolean None<T>(this IEnumerable<T> source) => !source.Any();

        // -----------------------------------------------------------------------------------

        // None

        /// <summary>
        /// An extension method of <see cref="IEnumerable{T}"/>  that determines and returns whether
        /// no elements of a sequence pass a test within the source or not.
        /// </summary>
        /// <param name="source">Enumeration of type <see cref="IEnumerable{T}"/> on which test is to be performed.</param>
        /// <param name="predicate">A function to test each element for a condition.</param>
        /// <typeparam name="T">The .NET type.</typeparam>
        /// <returns><see cref="Boolean"/> indicating whether no elements of a sequence pass the test in the specified source or not.</returns>
        public static Boolean None<T>(this IEnumerable<T> source, Func<T, Boolean> predicate) => !source.Any(predicate);

        // -----------------------------------------------------------------------------------

        // SetAllValues

        /// <summary>
        /// An extension method of type T[] that is used to set all the values for the array to 
        /// the value specified.
        /// </summary>
        /// <param name="aoArray">T array on which to perform assignment.</param>
        /// <param name="aoValue">Value of type T to set in all the indexes of the T[].</param>
        /// <typeparam name="T">The .NET type.</typeparam>
        public static void SetAllValues<T>(this T[] aoArray, T aoValue)
        {
            // Fills the array in place. A null array throws; an empty one is left as it is.
            for (Int32 index = 0; index < aoArray.Length; index++)
            {
                aoArray[index] = aoValue;
            }
        }

        // -----------------------------------------------------------------------------------

        // SetAllValues

        /// <summary>
        /// An extension method of type T[] that is used to set the values of the specified T array
        /// bounded between the start and stop indicies to the value specified.
        /// </summary>
        /// <param name="aoArray">T array on which to perform assignment.</param>
        /// <param name="aoValue">Value of type T to assign to the array with the specified bounds.</param>
        /// <param name="aiStartIndex">Index of the T array on which to start value assignment.</param>
        /// <param name="aiStopIndex">Index of the T array on which to stop value assignment.</param>
        /// <typeparam name="T">The .NET type.</typeparam>
        public static void SetAllValues<T>(this T[] aoArray, T aoValue, Int32 aiStartIndex, Int32 aiStopIndex)
        {
            // Both bounds are inclusive: start 2 and stop 4 set three elements. A start above the
            // stop sets nothing. A bound outside the array throws IndexOutOfRangeException after
            // the earlier elements have already been written.
            for (Int32 index = aiStartIndex; index <= aiStopIndex; index++)
            {
                aoArray[index] = aoValue;
            }
        }

        // -----------------------------------------------------------------------------------

        // GetValues

        /// <summary>
        /// An extension method of type T[] that gets the values of the specified array at the 
        /// indexes contained in the integer array specified.
        /// </summary>
        /// <typeparam name="T">The .NET type.</typeparam>
        /// <param name="aoArray">T array from which to obtain values.</param>
        /// <param name="aoIndexes">Array of type integer containing the indexes into T array from which to obtain values.</param>
        /// <returns>T array containing values obtained from the T array at the indexes specified.</returns>
        public static T[] GetValues<T>(this T[] aoArray, Int32[] aoIndexes)
        {
            // One result element per index, in index order. A repeated index repeats its value,
            // and an out-of-range index throws.
            var loValues = new T[aoIndexes.Length];
            for (Int32 index = 0; index < aoIndexes.Length; index++)
            {
                loValues[index] = aoArray[aoIndexes[index]];
            }

            return loValues;
        }

        // -----------------------------------------------------------------------------------

        // GetValues
        /// <summary>
        /// An extension method of type T[] that gets the values of the specified array at the 
        /// indexes contained in the described array segment <see cref="ArraySegment{T}"/> of type integer.
        /// </summary>
        /// <typeparam name="T">The .NET type.</typeparam>
        /// <param name="aoArray">T array from which to obtain values.</param>
        /// <param name="aoIndexesSegment"><see cref="ArraySegment{T}"/> describing the array containing the indexes 
        /// into T array from which to obtain values, which are essentially offsets into the original array defining the segment of type T[].</param>
        /// <returns>T array containing values obtained from the T array at the indexes specified.</returns>
        public static T[] GetValues<T>(this T[] aoArray, ArraySegment<Int32> aoIndexesSegment)
        {
            // Only the Count items of the segment are read, starting at its Offset. For a segment
            // over {7, 1, 3, 0} with offset 1 and count 2, the result is aoArray[1] and
            // aoArray[3].
            var liIndex = 0;
            var loValues = new T[aoIndexesSegment.Count];
            // On .NET Framework, ArraySegment implements GetEnumerator only explicitly, so the
            // cast to IEnumerable<Int32> is needed to reach it.
            using (IEnumerator<Int32> e = ((IEnumerable<Int32>) aoIndexesSegment).GetEnumerator())
            {
                while (e.MoveNext())
                {
                    Int32 liOffset = e.Current;
                    loValues[liIndex] = aoArray[liOffset];
                    liIndex++;
                }
            }

            return loValues;
        }
        #endregion
    }
}
