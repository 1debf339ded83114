/*
 * Always returns IsSucceed true without starting or inspecting any service; the parameter
 * dictionary is ignored.
 */
using LorviNor.Enums;
using LorviNor.Interfaces;
using System.Collections.Generic;
namespace LorviNor.SystemActions
{
    public class clsAction_StartWindowsService : ISystemAction
    {
        #region ISystemAction Members

        public string ActionName
        {
            get
            {
                return "StartWindowsService";
            }
        }

        public clsSystemActionResult Execute(Dictionary<eSystemActionParameter, object> prmDicActionParams)
        {
            clsSystemActionResult result = new clsSystemActionResult();
            result.IsSucceed = true;
            return result;
        }
        #endregion
    }
}
