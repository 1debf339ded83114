// LorviNor copy of the DalraZo.Helpers class of the same name, as the updater's callers name it.
using System;

namespace LorviNor.Helpers
{
    [Serializable]
    public struct clsHelper_StringItem
    {
       public string Name { get; set; }

       public string Value { get; set; }

       public clsHelper_StringItem(string prmName, string prmValue) : this()
       {
            this.Name = prmName;
            this.Value = prmValue;
       }
    }
}
