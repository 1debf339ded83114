/*
 * A DataContract record pairing a gateway's name, token and activation time with a response time
 * and whether SignalR reported a connection.
 */
using System;
using System.Runtime.Serialization;

namespace DalraZo.Core
{
    [DataContract]
    public class clsCommunicationStatus
    {
        [DataMember]
        public string GatewayName { get; set; }

        [DataMember]
        public string GatewayToken { get; set; }

        [DataMember]
        public DateTime ActivationDT { get; set; }

        [DataMember]
        public bool Response_IsSignalRConnected { get; set; }

        [DataMember]
        public DateTime ResponseDT { get; set; }


    }
}
