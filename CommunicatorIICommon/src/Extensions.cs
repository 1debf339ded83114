using System.Net.NetworkInformation;

namespace CommunicatorIICommon
{
    public static class Extensions
    {
        private static int _comm2Version;

        /// <summary>
        /// The build number of the running Communicator II, set at its start.
        /// </summary>
        public static int GetComm2Version()
        {
            return _comm2Version;
        }

        public static void SetComm2Version(int version)
        {
            _comm2Version = version;
        }

        /// <summary>
        /// True when a network connection is up.
        /// </summary>
        public static bool CheckNet()
        {
            return NetworkInterface.GetIsNetworkAvailable();
        }
    }
}
