/*
 * Compares objects with == on type object, which is reference identity; a null object hashes to
 * zero.
 */
using System.Collections.Generic;

namespace FenveDor
{
    public class ReferenceEqualityComparer : EqualityComparer<object>
    {
        public override bool Equals(object x, object y)
        {
            return x == y;
        }
        public override int GetHashCode(object obj)
        {
            if (obj == null) return 0;
            return obj.GetHashCode();
        }
    }
}
