using System;
using System.Collections.Generic;

namespace DalraZo.Helpers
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

        /// <summary>The value's [Description] text, else its name.</summary>
        public static string GetDescription(Enum prmValue)
        {
            var field = prmValue.GetType().GetField(prmValue.ToString());
            var attr = field == null ? null : (System.ComponentModel.DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(System.ComponentModel.DescriptionAttribute));
            return attr != null ? attr.Description : prmValue.ToString();
        }
    }
}
