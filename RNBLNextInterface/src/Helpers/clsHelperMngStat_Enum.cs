using System;
using System.Collections.Generic;

namespace RNBLNext.Interface.Helpers
{
    public static class clsHelperMngStat_Enum
    {
        /// <summary>
        /// This method is converting an enum type to Dictionary key/Value pair object.
        /// The key = enum name
        /// The value = the value of the enum name
        /// </summary>
        /// <param name="prmEnumType">A Type of Enum i.e. typeof(eEnumName)</param>
        /// <returns>Return a Dictionary of key (enum name) and Value (the value of the enum name) </returns>
        public static Dictionary<string, int> ConvertToStringIntDictionary(Type prmEnumType)
        {
            Dictionary<string, int> dic = new Dictionary<string, int>();

            foreach (object value in Enum.GetValues(prmEnumType))
            {
                dic.Add(value.ToString(), Convert.ToInt32(value));
            }
            return dic;
        }
    }
}
