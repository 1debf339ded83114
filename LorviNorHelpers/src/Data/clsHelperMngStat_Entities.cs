/*
 * Builds an Entity Framework context of any type that has a parameterless constructor, starting
 * from a raw connection string. The string is split on semicolons and rewritten. Any Provider
 * segment is removed, a User ID segment with no real value is removed, and
 * MultipleActiveResultSets=True is appended when absent. The adjusted string is then set on the
 * new context's connection. Lazy loading and proxy creation are switched off before the context is
 * returned.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text.RegularExpressions;

namespace LorviNor.Helpers.Data
{
    public class clsHelperMngStat_Entities
    {
        public static TEntityContext CreateEntityFrameworkContext<TEntityContext>(string prmConnectionStr) where TEntityContext : System.Data.Entity.DbContext, new()
        {
            #region Variables
            string ctxName;
            string assemblyName;
            string entitiesTypeName;
            string connectionString;
            string[] arrConnStr;
            string strProvider;
            string strUserID;
            string strMultipleActResSet;
            #endregion

            try
            {
                ctxName = typeof(TEntityContext).FullName;
                assemblyName = typeof(TEntityContext).Assembly.GetName().Name;
                entitiesTypeName = ctxName.Replace(string.Format("{0}.", assemblyName), "");

                connectionString = prmConnectionStr;
                arrConnStr = connectionString.Split(';');
                // Matching is a case-insensitive substring test on each segment, and only the
                // first matching segment is used.
                strProvider = arrConnStr.Where(e => e.ToLower().Contains("Provider".ToLower())).FirstOrDefault();
                if (!string.IsNullOrEmpty(strProvider))
                {
                    // Removes that segment together with any whitespace and semicolons after it;
                    // the segment text itself serves as the regex pattern.
                    connectionString = Regex.Replace(connectionString, strProvider + @"[\s]*[;]*", "");
                }
                strUserID = arrConnStr.Where(e => e.ToLower().Contains("User ID".ToLower())).FirstOrDefault();
                if (!string.IsNullOrEmpty(strUserID))
                {
                    string[] arrStr = strUserID.Split('=');
                    // True when the part after '=' is missing, empty or two double quotes; e.g.
                    // 'User ID=' splits into two parts with an empty second one, so the segment is
                    // dropped.
                    if ((arrStr.Length < 2 || string.IsNullOrEmpty(arrStr[1]) || arrStr[1] == @"""""") == true)
                    {
                        connectionString = Regex.Replace(connectionString, strUserID + @"[\s]*[;]*", "");
                    }
                }
                strMultipleActResSet = arrConnStr.Where(e => e.ToLower().Contains("MultipleActiveResultSets".ToLower())).FirstOrDefault();
                if (string.IsNullOrEmpty(strMultipleActResSet))
                {
                    string semiColonToAdd = "";
                    // E.g. 'Data Source=x' gains ';' and becomes 'Data
                    // Source=x;MultipleActiveResultSets=True'; an empty string here makes
                    // Substring throw.
                    if (connectionString.Trim().Substring(connectionString.Trim().Length - 1) != ";")
                        semiColonToAdd = ";";
                    connectionString = string.Format("{0}{1}MultipleActiveResultSets=True", connectionString, semiColonToAdd);
                }

                TEntityContext ts = new TEntityContext();
                ts.Database.Connection.ConnectionString = connectionString;
                // With both off, related entities are not loaded on access and results are plain
                // entity instances, so callers must load navigation properties explicitly.
                ts.Configuration.LazyLoadingEnabled = false;
                ts.Configuration.ProxyCreationEnabled = false;

                return ts;
            }
            catch (Exception)
            {
                // A bare throw keeps the original stack trace.
                throw;
            }
        }
    }

}
