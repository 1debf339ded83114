/*
 * Holds a log message as integer-keyed string fields in a dictionary that allows concurrent
 * updates.
 */
using System.Collections.Concurrent;
using LorviNor.Helpers.Data;

namespace LorviNor.Helpers.Logger
{
    public class clsHelper_LogMessage
    {
        /// <summary>
        /// Outside code can edit entries but cannot replace the dictionary, because the setter is
        /// private.
        /// </summary>
        public ConcurrentDictionary<int, string> Fields { get; private set; }

        public clsHelper_LogMessage()
        {
            Fields = new ConcurrentDictionary<int, string>();
        }
    }
}
