/*
 * Callback signatures: one reports an exception with a friendly message, one receives a DataTable
 * to log.
 */
using System;


namespace LorviNor.Helpers.Logger
{
    public delegate void clsHelper_OnLogException(System.Exception prmException, string prmFriendlyMessage);
    public delegate void clsHelper_OnLogToDbHandler(System.Data.DataTable prmDtToLog);
}
