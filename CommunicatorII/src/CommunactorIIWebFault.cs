using System.Runtime.Serialization;

namespace CommunicatorII
{
    /// <summary>
    /// Web Service returned failure status
    /// </summary>
    [DataContract]
    public class CommunactorIIWebFault
    {
        /// <summary>
        /// Description of failure
        /// </summary>
        [DataMember]
        public string Message { get; set; }

        /// <summary>
        /// Constructor
        /// </summary>
        public CommunactorIIWebFault(string message)
        {
            Message = message;
        }
    }
}
