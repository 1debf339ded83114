/*
 * Reports a running service without checking anything. It always returns a result with ReturnValue
 * true and IsSucceed true, whatever parameters are passed.
 */
using LorviNor.Enums;
using LorviNor.Interfaces;
using System.Collections.Generic;


namespace LorviNor.SystemActions
{
    internal class clsAction_IsServiceRunning : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "IsServiceRunning";
            }
        }

        public clsSystemActionResult Execute(Dictionary<eSystemActionParameter, object> prmDicActionParams)
        {
            clsSystemActionResult result = new clsSystemActionResult();
            result.ReturnValue = true;
            result.IsSucceed = true;
            return result;
        }

        #endregion
    }
}
