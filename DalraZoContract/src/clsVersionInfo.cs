/*
 * Version record marked as a data contract, so only VersionID, IOSVersion and AndroidVersion are
 * serialized; ValueDT, VersionNumber and Comments stay out of that contract.
 */
using System;

namespace DalraZo.Contract
{
    [System.Runtime.Serialization.DataContract]
    public class clsVersionInfo
    {
        [System.Runtime.Serialization.DataMember]
        public int VersionID { get; set; }

        public DateTime ValueDT { get; set; }

        public string VersionNumber { get; set; }

        [System.Runtime.Serialization.DataMember]
        public string IOSVersion { get; set; }

        [System.Runtime.Serialization.DataMember]
        public string AndroidVersion { get; set; }

        public string Comments { get; set; }
    }
}
