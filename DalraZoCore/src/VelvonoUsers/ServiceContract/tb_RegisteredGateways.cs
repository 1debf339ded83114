/*
 * Data contract for a gateway registered to an account: identity, versions, activity dates,
 * contact details, free disk space and access type. IsConnected is not stored; it is read from the
 * attached clsGatewayConnections each time it is accessed. AccessType is cast from AccessTypeID.
 * The constructor gives a new record the otherGatawayUser access type.
 */
using System;
using System.Runtime.Serialization;
using DalraZo.Contract.VelvonoUsers.Enums;
using DalraZo.Core.BaseClasses;
using DalraZo.Core.LittleBird;
using SelleTor.Model;

namespace DalraZo.Core.VelvonoUsers.ServiceContract
{
    [DataContract()]
    public class tb_RegisteredGateways
    {
        public tb_RegisteredGateways Clone()
        {
            // A member-wise copy, so the clone shares the same GatewayConnectionsObj and both
            // report the same live IsConnected value.
            return this.MemberwiseClone() as tb_RegisteredGateways;
        }

        [DataMember()]
        public int ID { get; set; }

        [DataMember()]
        public string GatewayCode { get; set; }
        
        [DataMember()]
        public string GatewayAliasName { get; set; }
        
        [DataMember()]
        public DateTime RegisterDT { get; set; }
        
        [DataMember()]
        public DateTime? LastConnectedDT { get; set; }
        
        [DataMember()]
        public DateTime? LastAliasNameChangeDT { get; set; }
        
        [DataMember()]
        public DateTime? LastDisconnectedDT { get; set; }
        
        [DataMember()]
        public string VersionNumber { get; set; }
        
        [DataMember()]
        public string RnblVersion { get; set; }
        
        [DataMember()]
        public int? GatewayType { get; set; }
        
        [DataMember()]
        public DateTime? ActivationDT { get; set; }
        
        [DataMember()]
        public string Comments { get; set; }
        
        [DataMember()]
        public bool? IsActive { get; set; }
        
        [DataMember()]
        public bool? IsConnectedToWeb { get; set; }
        
        [DataMember()]
        public bool? IsHasTouch { get; set; }
        
        [DataMember()]
        public string ConnectedFromCountry { get; set; }
        
        [DataMember()]
        public string TeamViewerID { get; set; }
        
        [DataMember()]
        public int? ConnectedUsersCount { get; set; }
        
        [DataMember()]
        public int? HousesCount { get; set; }

        [DataMember()]
        public bool IsScanning { get; set; }

        [DataMember()]
        public bool IsConnected
        {
            get
            {
                bool ret = false;
                // False when no connections object is attached. Otherwise it is true while that
                // object holds at least one connection ID.
                if (GatewayConnectionsObj != null)
                {
                    ret = GatewayConnectionsObj.IsConnected;
                }
                return ret;
            }
        }
        /// <summary>
        /// Not marked DataMember, so it is left out of the data contract and only the derived
        /// IsConnected value is exposed.
        /// </summary>
        public clsGatewayConnections GatewayConnectionsObj { get; set; }

        [DataMember()]
        public int AccessTypeID { get; set; }

        [DataMember()]
        public eAccessType AccessType { get { return (eAccessType)AccessTypeID; } }

        [DataMember()]
        public int? DealerID { get; set; }

        [DataMember()]
        public string ContactEmailAddress { get; set; }

        [DataMember()]
        public string ContactPhoneNumber { get; set; }

        [DataMember()]
        public string ContactAddress { get; set; }

        [DataMember()]
        public long? FreeSpaceOnDriveC { get; set; }

        [DataMember()]
        public long? FreeSpaceOnDriveD { get; set; }

        public tb_RegisteredGateways()
        {
            // Without this line, AccessTypeID would start at 0 like any other int.
            AccessTypeID = Convert.ToInt32(eAccessType.otherGatawayUser);
        }
    }
}
