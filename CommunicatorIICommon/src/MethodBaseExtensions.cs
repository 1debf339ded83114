using System.Reflection;

namespace CommunicatorIICommon
{
    public static class MethodBaseExtensions
    {
        /// <summary>
        /// Type and method name, e.g. "CommunicatorIICommon.DbConnector`1.Insert".
        /// </summary>
        public static string FullName(this MethodBase method)
        {
            if (method == null) return string.Empty;
            return method.DeclaringType == null ? method.Name : method.DeclaringType.FullName + "." + method.Name;
        }
    }
}
