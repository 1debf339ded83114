/*
 * Tracks the live SignalR connections of one gateway and carries its name, alias, token, version,
 * type and helper objects. Connection IDs are kept as keys in DicConnectionIDs.
 * AddSignalRConnection and RemoveSignalRConnection change that set, ClearSignalRConnections
 * empties it, and IsConnected is true while it holds any ID. The most recent ID passed to
 * AddSignalRConnection is remembered separately and returned by GetSignalRConnection. The request
 * factory and EndRequest are virtual hooks: in this class the factory returns null and EndRequest
 * does nothing.
 */
using System;
using System.Collections.Concurrent;
using Velvono.Interfaces.Models;
using DalraZo.Contract;

namespace DalraZo.Core.BaseClasses
{
    public class clsGatewayConnections
    {
        public virtual ConcurrentDictionary<string, object> DicCurrGatewayRequests { get; set; }
        public virtual ConcurrentDictionary<string, object> DicCurrGatewayResponses { get; set; }
        public virtual string GatewayName { get; set; }

        public virtual string GatewayAliasName { get; set; }

        public virtual string GatewayToken { get; set; }

        public virtual string GatewayVersion { get; set; }

        public virtual eHouseType GatewayType { get; set; }
        
        /// <summary>
        /// Keys and values are both the connection ID, and only the keys are used. The constructor
        /// creates it, so it is not null unless a caller assigns null.
        /// </summary>
        public virtual System.Collections.Concurrent.ConcurrentDictionary<string, string> DicConnectionIDs { get; set; }
        
        public virtual clsMngIns_CommandHelpers CommandHelpers { get; set; }
        public virtual clsSiteControllersInfoResponse SiteControllersInfo { get; set; }

        public string GetSignalRConnection()
        {
            // Returns the last ID given to AddSignalRConnection, null before any add, or an empty
            // string after ClearSignalRConnections. RemoveSignalRConnection does not reset it, so
            // a removed ID can still be returned.
            return lastSignarRConnectionID;
        }

        private string lastSignarRConnectionID { get; set; }

        public DateTime LastComboxCommunicationTestDT { get; set; }

        public void ClearSignalRConnections()
        {
            Console.WriteLine(string.Format("--Gateway: {0} >> ClearSignalRConnections: {1}", this.GatewayAliasName, DicConnectionIDs.Count));
            lastSignarRConnectionID = "";
            DicConnectionIDs.Clear();
        }

        public void AddSignalRConnection(string prmConnectionID)
        {
            if (!DicConnectionIDs.ContainsKey(prmConnectionID))
            {
                DicConnectionIDs.TryAdd(prmConnectionID, prmConnectionID);
                Console.WriteLine("--Gateway: " + this.GatewayAliasName + " >> AddSignalRConnection: " + prmConnectionID);
            }
            // Set even when the ID was already present, so re-adding an existing ID makes it the
            // current one again.
            lastSignarRConnectionID = prmConnectionID;
        }

        public void RemoveSignalRConnection(string prmConnectionID)
        {
            if (DicConnectionIDs.ContainsKey(prmConnectionID))
            {
                string tempStr = "";
                DicConnectionIDs.TryRemove(prmConnectionID, out tempStr);
                Console.WriteLine("--Gateway: " + this.GatewayAliasName + " >> RemoveSignalRConnection: " + prmConnectionID);
            }
        }
        
        public bool IsConnected
        {
            get
            {
                // Example: adding two IDs and removing one leaves Count at 1, so the gateway still
                // counts as connected.
                return DicConnectionIDs.Count > 0;
            }
        }

        public clsGatewayConnections()
        {
            DicConnectionIDs = new System.Collections.Concurrent.ConcurrentDictionary<string, string>();
        }

        /// <param name="prmMethodName"></param>
        /// <param name="prmParamsObj"></param>
        /// <param name="prmHouseNumber"></param>
        /// <param name="prmCommandID"></param>
        /// <param name="prmUserName"></param>
        /// <returns></returns>
        public virtual clsGatewayRequest<TParams> CreateNewWebRequestObj<TParams>(string prmMethodName, TParams prmParamsObj, int? prmHouseNumber = null, int? prmCommandID = null, string prmUserName = null)
        {
            
            // The base implementation returns null; overrides supply the request object.
            return null;
        }

        public clsGatewayRequest<TParams> CreateNewWebRequestObj<TParams>(string prmMethodName)
        {
            // Passes default(TParams) as the parameters and leaves the house number, command ID
            // and user name null. The overload it calls is virtual, so an override handles the
            // call.
            return CreateNewWebRequestObj<TParams>(prmMethodName, default(TParams));
        }

        public virtual void EndRequest(string prmSpecificGatewayRequestID)
        {

        }
    }
}
