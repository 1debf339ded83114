/*
 * Migrates the gateway's single encrypted data file into three separate objects: user settings,
 * system settings and runtime data. ReadUnifiedGatewayDataFile decrypts and deserializes the old
 * file into the shared static UnifiedGatewayDataObj, falling back to the file's backup.
 * ConvertOlderGatewayDBToNewerFormat then copies from that field into a fresh
 * clsMngIns_GatewayData. When reading fails or copying throws, the defaults are reset and
 * clsMngStat_GatewayDB.GatewayData is saved instead. A save is attempted on every path.
 */
using System;
using System.IO;
using DalraZo.Core;
using DalraZo.Core.GatawayDB;
using DalraZo.Helpers;
using DalraZo.Helpers.Security;

namespace DalraZo.GatewayBL
{

    public static class clsMngConvertUnifiedGatewayDB
    {
        /// <summary>
        /// Set only by ReadUnifiedGatewayDataFile and read straight after by the convert method.
        /// The value stays in the field after the call.
        /// </summary>
        private static clsUnifiedGatewayData UnifiedGatewayDataObj;


        /// <summary>
        /// convert the older unified gateway data into the separated user settings, system settings and runtime data objects
        /// </summary>
        public static bool ConvertOlderGatewayDBToNewerFormat()
        {
            // True only when the data was read and copied. The default fallback returns false even
            // though its data is still saved below.
            bool retValue = false;

            clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Start Convert Unified Gateway process");

            // A new container is built from the combox serial number. On both failure paths it is
            // replaced by the static GatewayData.
            clsMngIns_GatewayData tmpGatewayDB = new clsMngIns_GatewayData(clsMngStat_GatewayDB.GetComboxSerialNumber());

            try
            {
                if (ReadUnifiedGatewayDataFile())
                {
                    clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Convert Unified Gateway Data To Three Seperated Objects");
                    

                    // Each of the three objects is filled from the same GatewayInfo through its
                    // own CopyFromunifiedGatewayData.
                    tmpGatewayDB.GatewayData_UserSettings.CopyFromunifiedGatewayData(UnifiedGatewayDataObj.GatewayInfo);
                    tmpGatewayDB.GatewayData_SystemSettings.CopyFromunifiedGatewayData(UnifiedGatewayDataObj.GatewayInfo);
                    tmpGatewayDB.GatewayData_RuntimeData.CopyFromunifiedGatewayData(UnifiedGatewayDataObj.GatewayInfo);

                    //additional copy values for dictionaries and helper objects
                    tmpGatewayDB.GatewayData_UserSettings.DicAccounts = UnifiedGatewayDataObj.DicAccounts;
                    tmpGatewayDB.GatewayData_UserSettings.DicUsers = UnifiedGatewayDataObj.DicUsers;
                    tmpGatewayDB.GatewayData_UserSettings.DicUsersComparisonSettings = UnifiedGatewayDataObj.DicUsersComparisonSettings;
                    tmpGatewayDB.GatewayData_UserSettings.CollectDataObj = UnifiedGatewayDataObj.CollectDataObj;
                    tmpGatewayDB.GatewayData_RuntimeData.AvailableLorviNors = UnifiedGatewayDataObj.AvailableLorviNors;
                    tmpGatewayDB.GatewayData_SystemSettings.LicenseInfo = UnifiedGatewayDataObj.LicenseInfo;

                    retValue = true;
                }
                else
                {
                    clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Fail reading unified data file - write defaut values");

                    //reset the default database
                    clsMngStat_GatewayDB.ResetCommboxDatabase();
                    clsMngStat_GatewayDB.ResetCommboxUsers();

                    // After both resets, the static GatewayData is taken as the object to save, so
                    // the default values are what gets written.
                    tmpGatewayDB = clsMngStat_GatewayDB.GatewayData;

                }




            }
            catch (Exception Ex)
            {
                // An exception anywhere in reading or copying discards the partly filled
                // tmpGatewayDB and takes the same reset-to-defaults path as a failed read.
                clsMngStat_GatewayDB.LogManagerObj.AddExceptionMessageToLog(Ex, "Convert Process: : clsMngConvertUnifiedGatewayDB.ConvertUnifiedGatewayDataToThreeSeperatedObjects");

                //reset the default database
                clsMngStat_GatewayDB.ResetCommboxDatabase();
                clsMngStat_GatewayDB.ResetCommboxUsers();

                tmpGatewayDB = clsMngStat_GatewayDB.GatewayData;
                retValue = false;
            }

            try
            {
                // Runs after either branch, in its own try block. A save failure is only logged
                // and does not change retValue.
                clsMngStat_GatewayDB.SaveDataToFileAfterConvert(tmpGatewayDB, true);
            }
            catch (Exception Ex)
            {
                clsMngStat_GatewayDB.LogManagerObj.AddExceptionMessageToLog(Ex, "Convert Process - Saving Files : clsMngConvertUnifiedGatewayDB.ConvertUnifiedGatewayDataToThreeSeperatedObjects");
            }

            return retValue;
        }


        /// <summary>
        /// read the older file (or its backup) into the unified gateway data object
        /// </summary>
        private static bool ReadUnifiedGatewayDataFile()
        {
            bool retValue = false;

            try
            {
                clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Read Unified Gateway Data File");


                // Reads the old file's text, decrypts it with saveToFileSecret, then deserializes
                // the JSON. A failure in any of these steps throws into the catch.
                UnifiedGatewayDataObj =
                    clsHelperMngStat_Serialization.JsonDeserializeNewton<clsUnifiedGatewayData>(

                        clsMngStat_StringCipher.Decrypt(File.ReadAllText(
                            clsMngStat_GatewayDB.OldGatewayDataFileName
                            ),

                            clsMngStat_GatewayDB.saveToFileSecret)


                            );

                if (UnifiedGatewayDataObj != null)
                {
                    clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Received Unified data from old file succeded");
                }
                else
                {
                    // Throwing sends a null deserialize result down the same backup path as a
                    // read, decrypt or parse error.
                    throw new Exception("Original gateway return a null object after Deserialize operation - try to restore from backup");
                }


                retValue = true;


            }
            catch (Exception Ex)
            {
                clsMngStat_GatewayDB.LogManagerObj.AddExceptionMessageToLog(Ex, "Convert Process: clsMngConvertUnifiedGatewayDB.ReadUnifiedGatewayDataFile");


                //check if a backup file exist
                string strBackupFileName = clsMngStat_GatewayDB.OldGatewayDataFileName + clsMngStat_GatewayDB.C_dataFileBackupExtesion;
                if (File.Exists(strBackupFileName))
                {
                    // This backup read sits inside the catch with no try of its own. An exception
                    // here propagates to ConvertOlderGatewayDBToNewerFormat, whose catch resets to
                    // defaults.
                    UnifiedGatewayDataObj =
                        clsHelperMngStat_Serialization.JsonDeserializeNewton<clsUnifiedGatewayData>(

                            clsMngStat_StringCipher.Decrypt(File.ReadAllText(
                                strBackupFileName
                                ),
                                clsMngStat_GatewayDB.saveToFileSecret)
                                );

                    if (UnifiedGatewayDataObj != null)
                    {
                        clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Received Unified data from backup succeded");
                        // Success requires a non-null object from the backup.
                        retValue = true;
                    }
                    else
                    {
                        clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Read Unified Gateway backup File return a null object after Deserialize operation");
                    }


                }
                else
                {
                    clsMngStat_GatewayDB.LogManagerObj.AddInfoMessageToLog("Convert Process: Gateway backup File didn't found.");
                }



            }


            // False when the main file fails and the backup is missing or deserializes to null.
            return retValue;
        }

    }

}
