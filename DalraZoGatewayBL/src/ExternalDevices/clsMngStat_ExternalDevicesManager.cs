/*
 * Routes external-device requests from the gateway. Saving and reading device settings go through
 * the gateway database. Reading live data uses a device chosen by the DeviceType parameter.
 * ReadExternalDevice picks a reader class, disposes it after one ReadDeviceInfo call, and returns
 * that reader's IsOK/Data/ErrorMessage dictionary with DeviceType added.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using DalraZo.Contract;
using DalraZo.Contract.Enums;
using DalraZo.Helpers.Services;
using DalraZo.Core;
using DalraZo.Core.GatewayDB;
using DalraZo.GatewayBL.ExternalDevices.FeedCast;
using DalraZo.GatewayBL.ExternalDevices.OpticFlock;

namespace DalraZo.GatewayBL.ExternalDevices
{
    public static class clsMngStat_ExternalDevicesManager
    {
        /// <summary>
        /// Wraps the validation notifications from the database save in a service response; no
        /// other fields of the response are set here.
        /// </summary>
        public static clsHelper_ServiceSaveReponse SaveExternalDevicesToGatewayDB(Dictionary<string, string> prmDicParams)
        {
            return new clsHelper_ServiceSaveReponse()
            {
                lstValidationNotifications = clsMngStat_GatewayDB.SaveExternalDevicesData(prmDicParams),
            };
        }

        public static clsGatewayData_ExternalDevices GetExternalDevices()
        {
            return clsMngStat_GatewayDB.GetGatewayData().GatewayData_ExternalDevices;
        }

        /// <summary>
        /// prmDicParams must not be null. For example, DeviceType FeedCast yields the FeedCast
        /// reader's result plus DeviceType FeedCast, while DeviceType feedcast falls to default
        /// because the match is case-sensitive.
        /// </summary>
        public static Dictionary<string, string> ReadExternalDevice(Dictionary<string, string> prmDicParams)
        {
            var dicOut = new Dictionary<string, string>();
            if (prmDicParams.ContainsKey("DeviceType"))
            {
                switch (prmDicParams["DeviceType"])
                {
                    case "FeedCast":
                        {
                            dicOut = readFeedCastDevice(prmDicParams);
                            break;
                        }
                    case "OpticFlock":
                        {
                            dicOut = readOpticFlockDevice(prmDicParams);
                            break;
                        }
                    default:
                        {
                            dicOut["IsOK"] = "false";
                            dicOut["ErrorMessage"] = $"Unhandled External Device Type";
                            break;
                        }
                }

                // DeviceType is echoed for known and unknown types alike, but not when the key is
                // missing.
                dicOut["DeviceType"] = prmDicParams["DeviceType"];
            }
            else
            {
                dicOut["IsOK"] = "false";
                dicOut["ErrorMessage"] = $"Missing Device Type";
            }

            return dicOut;

        }
        
        /// <summary>
        /// The reader does not use prmDicParams; the using block disposes the reader once the read
        /// returns.
        /// </summary>
        private static Dictionary<string, string> readFeedCastDevice(Dictionary<string, string> prmDicParams)
        {
            var dicOut = new Dictionary<string, string>();
            using (clsMngInsExternalDevice_FeedCast feedCastDevice = new clsMngInsExternalDevice_FeedCast())
            {
                dicOut = feedCastDevice.ReadDeviceInfo();
            }

            return dicOut;
        }

        private static Dictionary<string, string> readOpticFlockDevice(Dictionary<string, string> prmDicParams)
        {
            var dicOut = new Dictionary<string, string>();
            using (clsMngInsExternalDevice_OpticFlock opticFlockDevice = new clsMngInsExternalDevice_OpticFlock())
            {
                dicOut = opticFlockDevice.ReadDeviceInfo();
            }

            return dicOut;
        }
    }
}
