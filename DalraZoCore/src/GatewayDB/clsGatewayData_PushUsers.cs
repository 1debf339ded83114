/*
 * Holds whether push is enabled and the list of push users. The constructor keeps the given list
 * reference as is, so a null list, or changes the caller makes later, show through.
 */
using System.Collections.Generic;
using DalraZo.Core.VelvonoUsers.ServiceContract;

namespace DalraZo.Core.GatewayDB
{
    public class clsGatewayData_PushUsers
    {
        public bool IsPushEnabled { get; set; }

        public List<clsPushUser> LstPushUsers { get; set; }

        /// <param name="isPushEnabled"></param>
        /// <param name="lstPushUsers"></param>
        public clsGatewayData_PushUsers(bool isPushEnabled, List<clsPushUser> lstPushUsers)
        {
            IsPushEnabled = isPushEnabled;
            LstPushUsers = lstPushUsers;
        }
    }
}
