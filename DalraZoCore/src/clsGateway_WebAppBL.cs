/*
 * Acts as the web application's gateway connection: it builds requests addressed to a gateway and
 * keeps track of them until they end. CreateNewWebRequestObj stamps each request with metadata
 * taken from the current web user, namely name, token and the access type from that user's
 * registered-gateway record. It then stores the request in DicCurrGatewayRequests under its
 * specific request ID. EndRequest later removes that entry and any response stored under the same
 * ID. Both dictionaries are concurrent, so requests can be added and ended from different threads.
 */
using System;
using System.Collections.Concurrent;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Contract;
using Velvono.Interfaces.Models;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers.Services;


namespace DalraZo.Core
{
    public class clsGateway_WebAppBL : clsGatewayConnections
    {
        #region Static	

        #endregion


        #region Properties
        #region Indexers
        #endregion
        #region Delegates

        public override ConcurrentDictionary<string, Object> DicCurrGatewayRequests
        {
            get;
            set;
        }
        public override ConcurrentDictionary<string, Object> DicCurrGatewayResponses
        {
            get;
            set;
        }

        public override string GatewayName
        {
            get;
            set;
        }

        public override string GatewayAliasName
        {
            get;
            set;
        }

        public override string GatewayToken
        {
            get;
            set;
        }

        public override string GatewayVersion
        {
            get;
            set;
        }
        public override eHouseType GatewayType
        {
            get;
            set;
        }

        public override ConcurrentDictionary<string, string> DicConnectionIDs 
        {
            get;
            set;
        }
        public override clsMngIns_CommandHelpers CommandHelpers
        {
            get;
            set;
        }

        public override clsSiteControllersInfoResponse SiteControllersInfo
        {
            get;
            set;
        }

        #endregion

        #region Local fields

        private object _generalGatewayRequestIDSync = new object();
        private object _specificGatewayRequestIDSync = new object();

        int _generalGatewayRequestID { get; set; }
        int _specificGatewayRequestID { get; set; }

        #endregion Local fields
        
        #endregion



        #region C'tor
        /// <summary>
        /// Only the two tracking dictionaries and CommandHelpers are created here; the name, token
        /// and other gateway properties stay null until they are assigned.
        /// </summary>
        public clsGateway_WebAppBL()
        {
            DicCurrGatewayRequests = new ConcurrentDictionary<string, object>();
            DicCurrGatewayResponses = new ConcurrentDictionary<string, object>();

            // The command helpers share the log manager held statically by the web requests
            // manager.
            CommandHelpers = new clsMngIns_CommandHelpers(clsMngIns_GatewaysRequests_Web.LogManagerObj);
        }
        #endregion

        #region IServices

        #endregion IServices
      
        #region Methods

       
        #region Main
        /// <summary>
        /// When a current user exists, their name and token are used, and prmUserName is ignored.
        /// Without a current user, prmUserName (if not blank) supplies the name and the token stays
        /// empty. The access type stays Unknown unless a registered gateway matches both the user's
        /// ID and this GatewayName.
        /// </summary>
        public override clsGatewayRequest<TParams> CreateNewWebRequestObj<TParams>(string prmMethodName, TParams prmParamsObj, int? prmHouseNumber = null, int? prmCommandID = null, string prmUserName = null)
        {
            clsGatewayRequest<TParams> res = null;

            string requestUserName = "";
            string requestUserToken = "";
            eAccessType prmUserAccessType = eAccessType.Unknown;

            if (clsMngIns_GatewaysRequests_Web.Instace.CurrUser != null)
            {
                requestUserName = clsMngIns_GatewaysRequests_Web.Instace.CurrUser.UserName;
                requestUserToken = clsMngIns_GatewaysRequests_Web.Instace.CurrUser.UserToken;
                tb_RegisteredGateways gatewayObj;
                if (clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.TryGetRegisteredGatewayByUserIdAndGatewayName(clsMngIns_GatewaysRequests_Web.Instace.CurrUser.ID, this.GatewayName, out gatewayObj))
                {
                    prmUserAccessType = gatewayObj.AccessType;
                }
            }
            else if (!String.IsNullOrWhiteSpace(prmUserName))
            {                
                requestUserName = prmUserName;
            }

            res = new clsGatewayRequest<TParams>()
            {
                GatewayRequestMetadata = clsGatewayRequestMetadata.Factory.CreateNewObj_Web(this.GatewayName, this.GatewayAliasName,
                                                                                           this.GetSignalRConnection(),
                                                                                           prmMethodName, requestUserName, requestUserToken,
                                                                                           prmUserAccessType),
                
                MethodName = prmMethodName,
                ParamsObj = prmParamsObj,
            };

            // House number and command ID are set after the factory call and may stay null.
            res.GatewayRequestMetadata.HouseNumber = prmHouseNumber;
            res.GatewayRequestMetadata.CommandID = prmCommandID;
            
            // TryAdd leaves an existing entry in place, so a request whose ID is already present
            // is returned to the caller but not tracked.
            DicCurrGatewayRequests.TryAdd(res.GatewayRequestMetadata.SpecificGatewayRequestID, res);

            return res;
        }

        /// <summary>
        /// An unknown ID does nothing. A stored response is removed only when its request was still
        /// registered.
        /// </summary>
        public override void EndRequest(string prmSpecificGatewayRequestID)
        {
            object requestObj;
            if (DicCurrGatewayRequests.TryGetValue(prmSpecificGatewayRequestID, out requestObj))
            {
                DicCurrGatewayRequests.TryRemove(prmSpecificGatewayRequestID, out requestObj);

                object responseObj;
                if (DicCurrGatewayResponses.TryGetValue(prmSpecificGatewayRequestID, out responseObj))
                {
                    DicCurrGatewayResponses.TryRemove(prmSpecificGatewayRequestID, out responseObj);
                }
            }
        }

        #region Additional

        #endregion
        #endregion

        #endregion
    }
}
