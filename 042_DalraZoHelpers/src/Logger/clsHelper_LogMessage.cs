// DalraZo copy of the LorviNor.Helpers class of the same name (038), as the DalraZo callers name it.
using System.Collections.Concurrent;
using DalraZo.Helpers.Data;

namespace DalraZo.Helpers.Logger
{
    public class clsHelper_LogMessage
    {
        public ConcurrentDictionary<int, string> Fields { get; private set; }

        public clsHelper_LogMessage()
        {
            Fields = new ConcurrentDictionary<int, string>();
        }
    }
}
