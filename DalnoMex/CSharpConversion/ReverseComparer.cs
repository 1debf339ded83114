/*
 * Reverses an ordering for non-generic sorting. It swaps the arguments passed to a wrapped
 * comparer, or inverts IComparable results when no comparer is wrapped.
 */
using System;
using System.Collections;

namespace DalnoMex
{
    public class ReverseComparer : IComparer
    {
        private readonly IComparer comparer;

        public ReverseComparer()
        {
        }

        public ReverseComparer(IComparer comparer)
        {
            this.comparer = comparer;
        }

        public int Compare(object x, object y)
        {
            if (comparer != null) return comparer.Compare(y, x);
            // Negating x.CompareTo(y) reverses the order. If only y is comparable, y.CompareTo(x)
            // already carries the reversed sign, and two nulls reach the exception.
            if (x != null && x is IComparable)
                return -((IComparable)x).CompareTo(y);
            if (y != null && y is IComparable)
                return ((IComparable)y).CompareTo(x);
            throw new ArgumentException("Neither argument supports the IComparable interface");
        }
    }
}
