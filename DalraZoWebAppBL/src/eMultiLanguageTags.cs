using System;

namespace DalraZo.WebAppBL
{
    /// <summary>
    /// This enum must has the same names as in multi language table
    /// </summary>
    public enum eMultiLanguageTags
    {
        Validation = 101,
        Exception,
        Alert = 104,
        System = 111,
    }
}
