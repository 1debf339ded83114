using System;
using System.Collections.Generic;

namespace LorviNor.Helpers
{
    public class clsHelperMngStat_Enum
    {
        /// <summary>The names and values of an enum, as the web pages read them.</summary>
        public static Dictionary<string, int> ConvertToStringIntDictionary(Type prmEnumType)
        {
            var dic = new Dictionary<string, int>();
            foreach (string name in Enum.GetNames(prmEnumType))
            {
                dic[name] = Convert.ToInt32(Enum.Parse(prmEnumType, name));
            }
            return dic;
        }
    }
}
