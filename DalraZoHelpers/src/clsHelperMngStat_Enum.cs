using System;

namespace DalraZo.Helpers
{
    /// <summary>The enum helpers of LorviNor.Helpers, with the one the DalraZo callers add.</summary>
    public class clsHelperMngStat_Enum : LorviNor.Helpers.clsHelperMngStat_Enum
    {
        /// <summary>The value's [Description] text, else its name.</summary>
        public static string GetDescription(Enum prmValue)
        {
            var field = prmValue.GetType().GetField(prmValue.ToString());
            var attr = field == null ? null : (System.ComponentModel.DescriptionAttribute)Attribute.GetCustomAttribute(field, typeof(System.ComponentModel.DescriptionAttribute));
            return attr != null ? attr.Description : prmValue.ToString();
        }
    }
}
