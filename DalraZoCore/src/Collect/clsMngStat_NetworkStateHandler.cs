/*
 * Keeps a static flag, IsDisableWebCommunication, that tells whether web communication should be
 * turned off because the machine is online only through a cellular link. Init starts a 30-second
 * timer and subscribes to network address changes, and both call checkIfDisableWebCommunication.
 * Init also runs the check once at the end so the flag is correct from the start. Each check reads
 * the gateway setting from clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo and the current interface
 * list, then rewrites the flag. The timer callback runs on a thread-pool thread, so the flag can
 * change while other code reads it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.NetworkInformation;
using System.Timers;
using DalraZo.Core.VelvonoUsers.ServiceContract;
using DalraZo.Helpers;

namespace DalraZo.Core.Collect
{
    public static class clsMngStat_NetworkStateHandler
    {
        public static bool IsInitialized { get; set; }
        
        /// <summary>
        /// Created and started in Init with a 30000 ms interval; this field keeps the timer
        /// referenced.
        /// </summary>
        static Timer timerCommunicationState { get; set; }

        /// <summary>
        /// Recomputed on every check. It is false whenever the gateway setting is off or not
        /// available.
        /// </summary>
        public static bool IsDisableWebCommunication { get; set; }
        
        #region public static --> Init() 

        /// <param name="prmIsDisableWebCommunicationOnCellularMode"></param>
        public static void Init(bool prmIsDisableWebCommunicationOnCellularMode)
        {
            IsInitialized = true;

            timerCommunicationState = new Timer();
            timerCommunicationState.Elapsed += TimerCommunicationState_Elapsed;
            timerCommunicationState.Interval = 30000; // 30 seconds
            timerCommunicationState.Start();
            
            // An address change triggers an immediate re-check instead of waiting up to 30 seconds
            // for the timer.
            NetworkChange.NetworkAddressChanged += NetworkAddressChangedCallback;
            // Without this first run, the flag would keep its default false until the first timer
            // tick or address change.
            checkIfDisableWebCommunication();
        }

        /// <param name="sender"></param>
        /// <param name="e"></param>
        static void TimerCommunicationState_Elapsed(object sender, ElapsedEventArgs e)
        {
            checkIfDisableWebCommunication();
        }

        /// <param name="sender"></param>
        /// <param name="e"></param>
        private static void NetworkAddressChangedCallback(object sender, EventArgs e)
        {
            checkIfDisableWebCommunication();
        }
        
        #endregion //--> public static void Init()

        static void checkIfDisableWebCommunication()
        {
            // Cellular interfaces are those named "cellular" in any letter case or of type Wman,
            // Wwanpp or Wwanpp2, and only those whose status is Up count.
            List<NetworkInterface> lstActiveCellularNetworks = NetworkInterface.GetAllNetworkInterfaces().Where(ee => ((ee.Name.ToLower() == "cellular".ToLower()
                                                                                                                    || ee.NetworkInterfaceType == NetworkInterfaceType.Wman
                                                                                                                    || ee.NetworkInterfaceType == NetworkInterfaceType.Wwanpp
                                                                                                                    || ee.NetworkInterfaceType == NetworkInterfaceType.Wwanpp2
                                                                                                                    ) && ee.OperationalStatus == OperationalStatus.Up)).ToList();

            // Every other interface whose status is Up, excluding loopback, so the loopback
            // adapter never counts as an alternative link. An adapter named "cellular" never lands
            // here, even if its type is Ethernet.
            List<NetworkInterface> lstActiveOtherNetworks = NetworkInterface.GetAllNetworkInterfaces().Where(ee => ee.Name.ToLower() != "cellular".ToLower()
                                                                                                                    && ee.NetworkInterfaceType != NetworkInterfaceType.Wman
                                                                                                                    && ee.NetworkInterfaceType != NetworkInterfaceType.Wwanpp
                                                                                                                    && ee.NetworkInterfaceType != NetworkInterfaceType.Wwanpp2
                                                                                                                    && ee.NetworkInterfaceType != NetworkInterfaceType.Loopback
                                                                                                                    && ee.OperationalStatus == OperationalStatus.Up

                                                                                                                    ).ToList();

            // All five conditions must hold. Example: with the setting on, a Wwanpp adapter Up and
            // an Ethernet adapter Up, the other list has one entry and the flag is false. With the
            // Ethernet adapter down and only loopback left, the other list is empty and the flag
            // becomes true. A null CommandHelpers or GatewayInfo short-circuits to false.
            if (clsRNBLAPI_Gateway.CommandHelpers != null
                && clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo != null
                && clsRNBLAPI_Gateway.CommandHelpers.GatewayInfo.IsDisableWebCommunicationOnCellularMode
                && lstActiveCellularNetworks.Count > 0
                && lstActiveOtherNetworks.Count == 0)
            {
                IsDisableWebCommunication = true;
            }
            else
            {
                IsDisableWebCommunication = false;
            }
        }

        /// <returns></returns>
        private static string displayNetworkInfo()
        {
            // Builds a text report that lists every interface with its name, type, status and
            // speed, then a second section repeating only the interfaces whose status is Up.
            string ret = "";

            List<NetworkInterface> lstActiveNetworks = new List<NetworkInterface>();
            ret += "NetworkInterfaces:" + Environment.NewLine;

            foreach (NetworkInterface ni in NetworkInterface.GetAllNetworkInterfaces())
            {
                ret += string.Format("Name: {0} , Type: {1} , OperationalStatus: {2} , OperationalStatus: {3} , Speed (MB): {4} {5}",
                                        ni.Name,
                                        ni.NetworkInterfaceType.ToString(),
                                        ni.OperationalStatus.ToString(),
                                        ni.OperationalStatus.ToString(),
                                        ni.Speed / 1000000,
                                        Environment.NewLine
                                        );

                if (ni.OperationalStatus == OperationalStatus.Up)
                {
                    lstActiveNetworks.Add(ni);
                }
            }
            ret += Environment.NewLine;
            
            ret += "Active Networks:" + Environment.NewLine;

            foreach (NetworkInterface ni in lstActiveNetworks)
            {
                ret += string.Format("Name: {0} , Type: {1} , OperationalStatus: {2} , OperationalStatus: {3} , Speed (mb): {4} {5}",
                                        ni.Name,
                                        ni.NetworkInterfaceType.ToString(),
                                        ni.OperationalStatus.ToString(),
                                        ni.OperationalStatus.ToString(),
                                        ni.Speed / 1048576,
                                        Environment.NewLine
                                        );
            }

            return ret;
        }
    }
}
