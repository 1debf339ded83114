/*
 * Reads the latest FeedCast data from a local HTTP service and returns it as a string dictionary.
 * The same file holds the JSON shapes used by FeedCast and OpticFlock payloads. ReadDeviceInfo
 * sends one GET to EndPointUrl and blocks until it finishes. It reports the outcome through the
 * keys IsOK, Data and ErrorMessage instead of throwing.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Net.Http;
using System.Threading.Tasks;
using DalraZo.Core;
using DalraZo.GatewayBL.ScheduledTasks;

namespace DalraZo.GatewayBL.ExternalDevices.FeedCast
{
    #region FeedCast data models
    /// <summary>
    /// One house entry with up to four optional bin IDs; a bin with no value stays null.
    /// </summary>
    public class clsFeedCastHouseItem
    {
        public int HouseNumber { get; set; }
        public int? BinID1 { get; set; }
        public int? BinID2 { get; set; }
        public int? BinID3 { get; set; }
        public int? BinID4 { get; set; }
    }

    public class clsExternalDevice_FeedCastResponse
    {
        public string FeedCast_Status { get; set; }
        public Dictionary<string, List<clsFeedCastHouseItem>> DicHouses { get; set; }
    }

    public class clsExternalDevice_OpticFlockResponse
    {
        public string OpticFlock_Status { get; set; }
        public Dictionary<string, List<clsFeedCastHouseItem>> DicHouses { get; set; }
    }

    #endregion FeedCast data models

    public class clsMngInsExternalDevice_FeedCast : IDisposable
    {
        public string EndPointUrl { get; set; }

        public clsMngInsExternalDevice_FeedCast()
        {
            // Default endpoint on the local machine; a caller can set EndPointUrl to another
            // address before calling ReadDeviceInfo.
            EndPointUrl = "http://localhost:34568/LBSService/FeedCast_LastRead";
        }

        #region IDisposable implementation
        /// <summary>
        /// Holds no resources, so nothing is released; implementing IDisposable lets callers wrap
        /// the reader in a using block.
        /// </summary>
        public void Dispose()
        {
            try
            {
            }
            catch { }
        }
        #endregion

        public Dictionary<string, string> ReadDeviceInfo()
        {
            var dicOut = new Dictionary<string, string>();

            string strResponse = null;
            // Runs the async request on the thread pool and blocks the caller with Wait, which
            // keeps the method synchronous; errors are caught inside, so Wait does not raise them.
            Task.Run(async () =>
            {
                using (HttpClient client = new HttpClient())
                {
                    try
                    {
                        var response = await client.GetAsync(EndPointUrl);
                        // A non-success status such as 404 throws here and lands in the catch,
                        // which sets IsOK to false.
                        response.EnsureSuccessStatusCode();
                        strResponse = await response.Content.ReadAsStringAsync();
                        dicOut["IsOK"] = "true";
                        // Data is the raw response body; it is not deserialized here.
                        dicOut["Data"] = strResponse;
                    }
                    catch (Exception err)
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, $"DalraZo.GatewayBL.clsMngInsExternalDevice_FeedCast.ReadDeviceInfo -> Exception", DalraZo.Contract.eLogActionType.General);
                        dicOut["ErrorMessage"] = "Unable to read external device";
                        dicOut["IsOK"] = "false";
                    }
                }
            }).Wait();
           
            return dicOut;
        }
    }
}
