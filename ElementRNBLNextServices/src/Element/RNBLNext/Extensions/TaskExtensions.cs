using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Element.RNBLNext.Extensions
{
    public static class TaskExtensions
    {
        /// <summary>The task's result, or a TimeoutException when it does not finish within the given milliseconds.</summary>
        public static async Task<T> TimeoutAfter<T>(this Task<T> task, int millisecondsTimeout)
        {
            if (await Task.WhenAny(task, Task.Delay(millisecondsTimeout)) != task)
                throw new TimeoutException();
            return await task;
        }

        public static bool TryRemove<TKey, TValue>(this Dictionary<TKey, TValue> dictionary, TKey key)
        {
            lock (dictionary)
                return dictionary.Remove(key);
        }
    }
}
