/*
 * Polls a generator controller over SNMP version 2 once per run and writes each reading into the
 * generator profile table. It also turns a 64-bit alarm bitmap into active alarms. The IP comes
 * from the first alarm-settings row. If the settings object is missing, the SNMP session is
 * invalid or the profile object is missing, the generator alarms are cleared and the cycle ends.
 * Most readings sit in their own try block, so a failure skips only that block. At the end, a
 * counter of successful writes decides whether the profile is timestamped and pushed to the web
 * application or all generator alarms are removed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Quartz;
using CommunicatorIICommon;
using SnmpSharpNet;


namespace CommunicatorII
{
    /// <summary>
    /// Quartz job. Alarms found in the bitmap are stored with type IDs offset by 1000, and when
    /// vanished alarms are removed only active alarms at or above 1000 are treated as generator
    /// alarms.
    /// </summary>
    public class GeneratorSNMPJob : IJob
    {
        /// <summary>
        /// Shared by CreateAlarm and RemoveVanishedActiveAlarms; it is created with the job
        /// instance, not on each Execute call.
        /// </summary>
        DbActiveAlarmsExtended _DbActiveAlarmsExtended = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
        DbDisabledAlarmsExtended _dbDisabledAlarms = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();

        public void Execute(IJobExecutionContext context)
        {
            // Counts successful profile writes across all the reads below; zero at the end is
            // treated as getting no information from the generator.
            int bGeneratorProfileUpdated = 0;
            DbGeneratorProfile dbGenaratorProfile = ObjectFactory.CreateType<DbGeneratorProfile>();
            string sProfileValue = string.Empty;

            ErrorHandler.DebugMessage("Generator SNMP Job one cycle.");

            try
            {
                string sIP = string.Empty;
                DbAlarmSettings dbAlarAlarmSettings = ObjectFactory.CreateType<DbAlarmSettings>();
                if (dbAlarAlarmSettings != null)
                {
                    // Only row 0 is read; an empty table throws here, and the outer catch clears
                    // the generator alarms.
                    sIP = dbAlarAlarmSettings.GetDataTable().Rows[0]["GeneratorIpAddress"].ToString();
                }
                else
                {
                    ErrorHandler.ErrorMessage("Error getting GeneratorIpAddress");
                    GeneratorAlarms.Instance().ClearAlarms();
                    return;
                }


                // Port 161 is the standard SNMP agent port, and "public" is the community string
                // sent with each Get.
                SimpleSnmp snmp = new SimpleSnmp(sIP, 161, "public");
                
                // When Valid is false no reads are made and the existing generator alarms are
                // cleared.
                if (!snmp.Valid)
                {
                    ErrorHandler.ErrorMessage("Error connecting to Generator");
                    GeneratorAlarms.Instance().ClearAlarms();
                    return; // Quit
                }

                if (dbGenaratorProfile == null)
                {
                    GeneratorAlarms.Instance().ClearAlarms();
                    ErrorHandler.ErrorMessage("Error creating DbGeneratorProfile DB will not be updated");
                    return;
                }

                
                // One Oid object is reused throughout: each later block calls Set to point it at
                // the next value, then looks the reply up in result with that same oid.
                Oid oid = new Oid(".1.3.6.1.4.1.41567.4.20.30.50.0");

               
                //////////////
                Dictionary<Oid, AsnType> result;
                try
                {
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    // A null result leaves the field unchanged and does not raise the counter.
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("FuelLevel", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }


                //////////////
                try
                {
                    // From here on, each block first repoints the shared oid; every Get overwrites
                    // result.
                    oid.Set(".1.3.6.1.4.1.41567.4.20.10.20.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        // The numeric unit state is stored as text through GetUnitMode, so for
                        // example "2" is written as "Auto".
                        dbGenaratorProfile.UpdateGenaratorProfileTable("UnitState", GetUnitMode(sProfileValue));
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                //////////////
                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.30.10.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        int nValue = 0;
                        if (int.TryParse(sProfileValue, out nValue)) // If we succeeded to parse
                        {
                            // Any positive value is stored as Working, and zero or a negative
                            // value as Rest; a reply that fails to parse writes nothing and is not
                            // counted.
                            if (nValue > 0)
                                dbGenaratorProfile.UpdateGenaratorProfileTable("UnitRunningOrRest", "Working");
                            else
                                dbGenaratorProfile.UpdateGenaratorProfileTable("UnitRunningOrRest", "Rest");
                            bGeneratorProfileUpdated++;
                        }
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
              

                //////////////
                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.30.20.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("OilPSI", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }


                //////////////
                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.30.40.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("WaterTemp", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                //////////////
                try
                {
                    // The three voltage reads share one try block, so an exception on the L1 read
                    // also skips L2 and L1-to-L2.
                    oid.Set(".1.3.6.1.4.1.41567.4.20.20.30.1.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("ACVoltsL1ToNeutral", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }

                    oid.Set(".1.3.6.1.4.1.41567.4.20.20.30.2.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("ACVoltsL2ToNeutral", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }

                    oid.Set(".1.3.6.1.4.1.41567.4.20.20.40.1.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("ACVoltsL1ToL2", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                //////////////
                try
                {
                    // Both current reads share one try block, so a failure on AmpL1 also skips
                    // AmpL2.
                    oid.Set(".1.3.6.1.4.1.41567.4.20.20.50.1.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("AmpL1", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }

                    oid.Set(".1.3.6.1.4.1.41567.4.20.20.50.2.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("AmpL2", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                //////////////
                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.30.80.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        // The raw value is divided by 10, so 12345 is stored as 1234.5.
                        // Convert.ToDecimal uses the current culture, and a non-numeric reply
                        // throws into the catch below and leaves RunningHours unchanged.
                        decimal d = Convert.ToDecimal(sProfileValue);
                        d /= 10;
                        sProfileValue = d.ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("RunningHours", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                //////////////
                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.30.30.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();
                        // Uses the same divide-by-10 scaling as RunningHours, so a reply of 135 is
                        // stored as 13.5.
                        decimal d = Convert.ToDecimal(sProfileValue);
                        d /= 10;
                        sProfileValue = d.ToString();
                        dbGenaratorProfile.UpdateGenaratorProfileTable("DCBattery", sProfileValue);
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
                
                //////////////

                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.40.30.1.6.1.2");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();

                        // The value is mapped through GetTransferSwitchPosition, so only "1" and
                        // "2" get their own text.
                        dbGenaratorProfile.UpdateGenaratorProfileTable("TransferSwitchPosition", GetTransferSwitchPosition(sProfileValue));
                        bGeneratorProfileUpdated++;
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                //////////////
                try
                {
                    oid.Set(".1.3.6.1.4.1.41567.4.20.60.20.0");
                    result = snmp.Get(SnmpVersion.Ver2, new[] { oid.ToString() });
                    if (result != null)
                    {
                        sProfileValue = result[oid].ToString();

                        // The reply is hex text that may contain spaces; they must be removed
                        // before each character is converted as a single hex digit.
                        sProfileValue = sProfileValue.Replace(" ", ""); // Remove Spaces

                        // Each hex digit becomes four bits, most significant first: "A" gives
                        // "1010" and "03" gives "00000011". A non-hex character makes
                        // Convert.ToInt32 throw into the catch below.
                        string binaryHex = string.Join(string.Empty,
                                                sProfileValue.Select(
                                                c => Convert.ToString(Convert.ToInt32(c.ToString(),16), 2).PadLeft(4, '0')
                                          )); // Convert to Binary

                        // Get the active alarms
                        List<int> NewListAlarmsPosition = new List<int>();
                        // Exactly 64 positions are checked, so the reply needs at least 16 hex
                        // digits; with fewer, indexing throws and the catch skips both the alarm
                        // update and the web push. Position i counts from the left, so
                        // "4000000000000000" sets only position 1.
                        for (int i = 0; i < 64; i++)
                        {
                            if (binaryHex[i] == '1')
                            {
                                ErrorHandler.DebugMessage("Generator add alarm in position " + i.ToString());

                                NewListAlarmsPosition.Add(i);
                                // Each set bit is stored at once through CreateAlarm, and the
                                // collected positions feed the two calls after the loop.
                                CreateAlarm(i);
                            }
                        }

                        GeneratorAlarms.Instance().BuildGeneratorAlarmString(NewListAlarmsPosition);
                        // Runs after this cycle's alarms are written, so any generator alarm whose
                        // bit is now clear is disabled; for example, active type 1005 is disabled
                        // when bit 5 is clear.
                        RemoveVanishedActiveAlarms(NewListAlarmsPosition);                       
                    }

                    ErrorHandler.DebugMessage("Send Generator table to Web Application");
                    // The bitmap read does not raise the counter, so a run where only the bitmap
                    // succeeded falls into the else branch and removes all generator alarms.
                    if (bGeneratorProfileUpdated > 0)
                    {
                        dbGenaratorProfile.UpdateGenaratorProfileTable("TimeStamp", DateTime.Now.ToString());
                        ClsConnectToWebApp.SetGeneratorProfileToWebApp();
                        ErrorHandler.DebugMessage("Update web application with Generator info");
                    }
                    else
                    {
                        ErrorHandler.ErrorMessage("Error getting any information from the Generator need to delete all generator alarms. ");
                        // An empty list makes RemoveVanishedActiveAlarms disable every active
                        // alarm of type 1000 or above.
                        List<int> NewListAlarmsPosition = new List<int>();
                        RemoveVanishedActiveAlarms(NewListAlarmsPosition);
                        GeneratorAlarms.Instance().ClearAlarms();
                    }
                }
                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }
            }

            catch (Exception ex)
            {
                // Any exception not caught by an inner block, such as a failed settings lookup,
                // ends the cycle with the generator alarms cleared.
                GeneratorAlarms.Instance().ClearAlarms();
                ErrorHandler.ErrorMessage("Generator SNMP one cycle failed. " + ex.ToString());
            }
        }


        /// <summary>
        /// Converts a bit position into an alarm type and writes it as active unless that type is
        /// in the disabled-alarms table; for example, position 7 becomes type 1007.
        /// </summary>
        private void CreateAlarm(int nAlarmID)
        {
            nAlarmID += 1000; // To differentiate from power board alarms and predifiened alarms

            if (_dbDisabledAlarms.ContainsSuitable(nAlarmID))
            {
                return; // This alarm disabled
            }

            ErrorHandler.DebugMessage("GeneratorSNMPJob Create alarm number " + nAlarmID.ToString());
            RawAlarmRecord newAlarmRecord = new RawAlarmRecord(nAlarmID, 0); // Since its not a power alarm only numbers

            ProcessedAlarmRecord processedAlarmRecord = new ProcessedAlarmRecord(newAlarmRecord);

            _DbActiveAlarmsExtended.InsertOrUpdateRawAlarm(processedAlarmRecord);
        }

        /// <summary>
        /// Disables, in DisabledByOperator mode, each active alarm of type 1000 or above whose
        /// position (type minus 1000) is not in the list; types below 1000 are left alone here.
        /// </summary>
        private void RemoveVanishedActiveAlarms(List<int> NewListAlarmsPosition)
        {
            foreach (var activeAlarm in _DbActiveAlarmsExtended)
            {
                if (activeAlarm.TypeId >= 1000)
                {
                    if (!NewListAlarmsPosition.Contains(activeAlarm.TypeId - 1000))
                    {
                        _DbActiveAlarmsExtended.DisableAlarm(activeAlarm, HistoryTable.DisabledMode.DisabledByOperator);
                    }
                }
            }
        }

        /// <summary>
        /// Maps the replies "0", "1" and "2" to Off, Manual and Auto; anything else, including an
        /// empty string, gives Other.
        /// </summary>
        private string GetUnitMode(string UnitMode)
        {
            string sValue = string.Empty;
            switch (UnitMode)
            {
                case "0":
                    sValue = "Off";
                    break;
                case "1":
                    sValue = "Manual";
                    break;
                case "2":
                    sValue = "Auto";
                    break;

                default:
                    sValue = "Other";
                    break;
            }

            return sValue;
        }


        /// <summary>
        /// Maps "1" to On and "2" to Off; every other reply is stored as Other.
        /// </summary>
        private string GetTransferSwitchPosition(string TransferPosition)
        {
            string sValue = string.Empty;
            switch (TransferPosition)
            {
                case "1":
                    sValue = "On";
                    break;
                case "2":
                    sValue = "Off";
                    break;

                default:
                    sValue = "Other";
                    break;
            }

            return sValue;
        }
    }
}
