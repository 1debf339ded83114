/*
 * Delegate type for handlers that take an exception along with a friendly message string.
 */
using System;

namespace DalraZo.Helpers.Logger
{
    public delegate void clsHelper_OnLogException(Exception prmException, string prmFriendlyMessage);
}
