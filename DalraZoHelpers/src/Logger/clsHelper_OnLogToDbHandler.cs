/*
 * Delegate type for handlers that receive a DataTable of rows to log.
 */
using System.Data;

namespace DalraZo.Helpers.Logger
{
    public delegate void clsHelper_OnLogToDbHandler(DataTable prmDtToLog);
}
