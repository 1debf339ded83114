using System;
using DalraZo.Core;

namespace DalraZo.WebSite
{
    /// <summary>The forms in which the site logs an exception: with no meta data (Global.asax.cs), or naming the function (AllServices).</summary>
    public static class clsMngIns_LogExtensions
    {
        public static string AddExceptionMessageToLog(this clsMngIns_Log prmLogManagerObj, Exception prmException, string functionName = "")
        {
            return prmLogManagerObj.AddExceptionMessageToLog(prmException, functionName);
        }
    }
}
