/*
 * Adapts a Comparison<T> delegate to both the generic and non-generic IComparer. The non-generic
 * Compare casts its arguments to T, so objects of another type throw InvalidCastException.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace LORDATIX
{
    public class ComparisonComparer<T>
        :IComparer<T>, IComparer
    {
        private readonly Comparison<T> _comparison;

        public ComparisonComparer(Comparison<T> comparison)
        {
            _comparison = comparison;
        }

        public int Compare(T x, T y)
        {
            return _comparison(x, y);
        }

        public int Compare(object x, object y)
        {
            return _comparison((T)x, (T)y);
        }
    }
}
