using System;
using System.Collections.Generic;

namespace Bootstrap
{
    /// <summary>ForEach over any sequence, as the jobs call it on sets, dictionaries and query results.</summary>
    public static class EnumerableExtensions
    {
        public static void ForEach<T>(this IEnumerable<T> items, Action<T> action)
        {
            foreach (var item in items)
                action(item);
        }
    }
}
