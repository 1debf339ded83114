/*
 * Builds an Entity Framework 6 DbContext of a given type from a raw connection string, first
 * adjusting that string. The string is split on semicolons once, and each adjustment looks up its
 * segment in that original split. A Provider segment is stripped, a User ID segment with an empty
 * value is stripped, and MultipleActiveResultSets=True is appended when absent. The context is
 * then created with lazy loading and proxy creation turned off.
 */
using System;
using System.Linq;
using System.Data.Entity;
using System.Text.RegularExpressions;

namespace DalraZo.Helpers.Data
{
    public class clsHelperMngStat_Entities
    {
        /// <summary>
        /// Requires a parameterless constructor; the adjusted string is assigned to the context's
        /// connection afterwards, replacing whatever that constructor configured.
        /// </summary>
        public static TEntityContext CreateEntityFrameworkContext<TEntityContext>(string prmConnectionStr)
            where TEntityContext : DbContext, new()
        {
            try
            {
                var strContextTypeFullName = typeof(TEntityContext).FullName;
                var strAssemblyName = typeof(TEntityContext).Assembly.GetName().Name;
                var strContextName = strContextTypeFullName.Replace(string.Format("{0}.", strAssemblyName), "");

                var strConnectionStr = prmConnectionStr;
                string[] arrsplitedConnStr = strConnectionStr.Split(new char[] { ';' });
                //Remove Provider
                string strSQLProvider = arrsplitedConnStr.Where(e => e.ToLower().Contains("Provider".ToLower())).FirstOrDefault();
                if (string.IsNullOrEmpty(strSQLProvider) == false)
                {
                    // Removes every occurrence of that exact segment text plus any spaces and
                    // semicolons following it; matching is a case-insensitive contains, so the
                    // first segment mentioning provider anywhere, key or value, is chosen.
                    strConnectionStr = Regex.Replace(strConnectionStr, Regex.Escape(strSQLProvider) + "[\\s]*[;]*", "");
                }
                //Remove empty user ID 
                string strSQLUserID = arrsplitedConnStr.Where(e => e.ToLower().Contains("User ID".ToLower())).FirstOrDefault();
                if (string.IsNullOrEmpty(strSQLUserID) == false)
                {
                    var arrStrSQLUserID = strSQLUserID.Split(new char[] { '=' });
                    // Example: "Data Source=x;Provider=P;User ID=;" loses "Provider=P;" above;
                    // here "User ID=" splits to ["User ID", ""] and is removed, leaving "Data
                    // Source=x;", which then gets "MultipleActiveResultSets=True" appended with no
                    // extra semicolon. A value of two double quotes also counts as empty.
                    if (arrStrSQLUserID.Length < 2 || string.IsNullOrEmpty(arrStrSQLUserID[1]) || arrStrSQLUserID[1] == "\"\"")
                    {
                       strConnectionStr = Regex.Replace(strConnectionStr, Regex.Escape(strSQLUserID) + "[\\s]*[;]*", "");
                    }
                }

                //Add MultipleActiveResultSets for enable to open multiple open transactions
                string strSQLMultActResSet = arrsplitedConnStr.Where(e => e.ToLower().Contains("MultipleActiveResultSets".ToLower())).FirstOrDefault();
                if (string.IsNullOrEmpty(strSQLMultActResSet))
                {
                    string strMultipleActiveResultSetsAdditional = "";
                    if (strConnectionStr.Trim().EndsWith(";") == false)
                    {
                        strMultipleActiveResultSetsAdditional = ";";
                    }
                    strConnectionStr = string.Format(@"{0}{1}MultipleActiveResultSets=True",strConnectionStr, strMultipleActiveResultSetsAdditional);
                }

                var strProperContext = strConnectionStr;
                var EntityFrameworkContext = new TEntityContext();
                EntityFrameworkContext.Database.Connection.ConnectionString = strProperContext;
                // With both off, navigation properties load only when included explicitly and
                // queries return plain entity instances rather than proxies.
                EntityFrameworkContext.Configuration.LazyLoadingEnabled = false;
                EntityFrameworkContext.Configuration.ProxyCreationEnabled = false;

                return EntityFrameworkContext;
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
