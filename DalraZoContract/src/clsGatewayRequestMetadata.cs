using System;
using DalraZo.Contract.Enums;
using DalraZo.Contract.VelvonoUsers.Enums;

namespace DalraZo.Contract
{
    /// <summary>
    /// Holds all data about a specific request/response.
    /// </summary>
    public class clsGatewayRequestMetadata
    {
        #region props

        /// <summary>
        /// Unique identifier of a request.
        /// </summary>
        public string SpecificGatewayRequestID { get; set; }

        /// <summary>
        /// Name of Gateway like instanle_1, instanle_2.
        /// </summary>
        public string GatewayName { get; set; }

        /// <summary>
        /// Friendly name of the Gateway.
        /// </summary>
        public string GatewayAliasName { get; set; }

        /// <summary>
        /// Gateway SignalR connection ID.
        /// </summary>
        public string GatewayConnectionId { get; set; }

        public string  MethodName { get; set; }

        /// <summary>
        /// Token which represents also the userID in primitive way.
        /// </summary>
        public string UserToken { get; set; }

        public string UserName { get; set; }

        public int? HouseNumber { get; set; }

        /// <summary>
        /// Main request type.
        /// </summary>
        public int? CommandID { get; set; }

        public DateTime? CreatedTimeStamp { get; set; }

        public DateTime? ServerTimeStamp { get; set; }

        public int StepNumber { get; set; }

        public eAccessType UserAccessType { get; set; }

        /// <summary>
        /// Updates the server time stamp and increments the StepNumber.
        /// </summary>
        public void UpdateWebStep()
        {
            this.ServerTimeStamp = DateTime.Now;
            this.StepNumber++;
        }

        /// <summary>
        /// Increments the StepNumber.
        /// </summary>
        public void UpdateGatewayStep()
        {
            this.StepNumber++;
        }

        #endregion props

        #region Object Creation
        /// <summary>
        /// Simple factory for elicudating the creation over massive amount of threads.
        /// </summary>
        public static class Factory
        {
            public static clsGatewayRequestMetadata CreateNewObj_Web(string prmGatewayName, string prmGatewayAliasName, string prmConnectionId, string prmMethodName
                                                    , string prmUserName, string prmUserToken, eAccessType prmUserAccessType)
            {
                clsGatewayRequestMetadata retVal = new clsGatewayRequestMetadata
                {
                    CreatedTimeStamp = DateTime.Now,
                    ServerTimeStamp = null,
                    StepNumber = 0,
                    GatewayName = prmGatewayName,
                    GatewayAliasName = prmGatewayAliasName,
                    GatewayConnectionId = prmConnectionId,
                    MethodName = prmMethodName,
                    UserName = prmUserName,
                    UserToken = prmUserToken,
                    SpecificGatewayRequestID = getSpecificGatewayRequestID(),
                    UserAccessType = prmUserAccessType
                };

                return retVal;
            }

            public static clsGatewayRequestMetadata CreateNewObj_Gateway(string prmGatewayName, string prmGatewayAliasName, string prmConnectionId, string prmMethodName
                                                    , string prmUserName, double prmServerGatewayTimeGapInMs)
            {
                clsGatewayRequestMetadata retVal = new clsGatewayRequestMetadata
                {
                    CreatedTimeStamp = DateTime.Now.AddMilliseconds(prmServerGatewayTimeGapInMs),
                    ServerTimeStamp = null,
                    StepNumber = 0,
                    GatewayName = prmGatewayName,
                    GatewayAliasName = prmGatewayAliasName,
                    GatewayConnectionId = prmConnectionId,
                    MethodName = prmMethodName,
                    UserName = prmUserName,
                    SpecificGatewayRequestID = string.Format("{0}_{1}", prmGatewayAliasName, getSpecificGatewayRequestID()),
                    UserAccessType = eAccessType.Admin
                };

                return retVal;
            }

            private static string getSpecificGatewayRequestID()
            {
                return Guid.NewGuid().ToString();
            }
        }
        #endregion
    }
}
