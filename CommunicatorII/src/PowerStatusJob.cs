/*
 * Refreshes power-board status once per run and publishes it to the web application. Execute
 * copies the parsed statuses into the power-board table and keeps the battery voltage and mains
 * flag to compute a battery percentage. It stores the battery status as text and stamps the local
 * time when mains power is absent. It then sets the server LED and the Email and PushNotification
 * flags from an internet check, pushes the power and hardware tables to the web app, and
 * initializes the modem. An exception in the main sequence ends the cycle with an error log.
 */
using System;
using System.Linq;
using Quartz;
using CommunicatorIICommon;
using CommunicatorII.LineModem;

namespace CommunicatorII
{
    public class PowerStatusJob : IJob
    {
        private DbStatusTypes _statusTypes = ObjectFactory.CreateType<DbStatusTypes>();
        private RawPowerStatusesProcessed _rawPowerStatuses;
        private DbPowerBoards _dbPowerStatuses;
     
        /// <summary>
        /// Sets the voltage range for the percentage: 11.8 V maps to 0%, and the top is 14.4 V with
        /// mains power or 12.6 V without.
        /// </summary>
        private double m_dMinVoltage = 11.8;
        private double m_dMaxVoltageMainPowerExist = 14.4;
        private double m_dMaxVoltageMainPowerNOTExist = 12.6;
 
        /// <summary>
        /// Scales linearly between the minimum and the mains-dependent maximum, clamped to 0 to
        /// 100. With mains, 13.1 V gives (13.1 − 11.8) × 100 / 2.6 = 50; without mains, 12.2 V
        /// gives 0.4 × 125 = 50. Only a MainPowerExist of exactly 1 selects the higher maximum.
        /// </summary>
        private int CalculateBatteryPercentage(double Voltage, int MainPowerExist)
        {
            ErrorHandler.DebugMessage(string.Format("CalculateBatteryPercentage MainPowerExist is {0} ", MainPowerExist));

            double dMaxBatteryVoltage = 0;

            if (MainPowerExist == 1)
            {
                dMaxBatteryVoltage = m_dMaxVoltageMainPowerExist;
            }
            else
            {
                dMaxBatteryVoltage = m_dMaxVoltageMainPowerNOTExist;
            }


            int nPercentage = 0;
            try
            {
                if (Voltage <= m_dMinVoltage)
                {
                    nPercentage = 0;
                }
                else
                    if (Voltage >= dMaxBatteryVoltage)
                    {
                        nPercentage = 100;
                    }
                    else
                    {
                        double diffVoltage = dMaxBatteryVoltage - m_dMinVoltage;
                        double dFactor = 100 / diffVoltage;

                        // Convert.ToInt32 rounds to the nearest integer, sending exact halves to
                        // the even neighbour, instead of truncating.
                        nPercentage = Convert.ToInt32((Voltage - m_dMinVoltage) * dFactor);

                    }

            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }
           
            return nPercentage;
        }

        /// <summary>
        /// Casting an int to the enum does not throw, so a value outside the listed cases returns
        /// an empty string.
        /// </summary>
        private string ConvertBatteryStatusToString(int nValue)
        {
            string sValue = string.Empty;
            try
            {
                switch ((MyResources.BatteryStatus)nValue)
                {
                    case MyResources.BatteryStatus.BATTERY_GOOD:
                        sValue = "Battery Installed";
                        break;
                    case MyResources.BatteryStatus.BATTERY_CHARGING:
                        sValue = "Battery Charging";
                        break;
                    case MyResources.BatteryStatus.BATTERY_LOW:
                        sValue = "Battery Low";
                        break;
                    case MyResources.BatteryStatus.BATTERY_NONE:
                        sValue = "Battery None";
                        break;
                    case MyResources.BatteryStatus.BATTERY_IN_TEST:
                        sValue = "Battery In Test";
                        break;
                    case MyResources.BatteryStatus.BATTERY_TEST_OK:
                        sValue = "Battery Test Ok";
                        break;
                    case MyResources.BatteryStatus.BATTERY_TEST_ERROR:
                        sValue = "Battery Test Error";
                        break;
                    case MyResources.BatteryStatus.BATTERY_ERROR:
                        sValue = "Battery Error";
                        break;
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }
            return sValue;
        }

        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("Power Status Job one cycle.");

            try
            {
                try
                {
                    // The instance is not kept; if building it throws, the error is logged and the
                    // cycle continues.
                    var rawPowerControllers = new RawPowerControllers();
                }
                catch (Exception ex)
                {
                    ErrorHandler.ErrorMessage("Failed to get virtual table from power board " + ex.ToString());
                }

                _rawPowerStatuses = ObjectFactory.CreateType<RawPowerStatusesProcessed>();
                _dbPowerStatuses = ObjectFactory.CreateType<DbPowerBoards>();

                double dVoltage = 0;
                int nMainPowerExists = 0;

                // Voltage and the mains flag stay 0 when their statuses are missing, which gives a
                // 0% battery and counts as no mains power.
                foreach (var statusRecord in _rawPowerStatuses)
                {
                    // The nested conditions copy every status except lastbattestresult and
                    // battery_status. battery_status is written below as text under
                    // Battery_Status, and lastbattestresult is not written anywhere in this job.
                    if(statusRecord.StatusName != "lastbattestresult")
                    if (statusRecord.StatusName!= "battery_status")
                    {
                        _dbPowerStatuses.UpdatePowerBoardTable(statusRecord.StatusName, statusRecord.Value);
                    }

                    if (statusRecord.StatusName == "battery_voltage")
                    {
                        dVoltage = Convert.ToDouble(statusRecord.Value);
                    }

                    if (statusRecord.StatusName == "mains_power_exist")
                    {
                        nMainPowerExists = Convert.ToInt32(statusRecord.Value);
                    }

                    if (statusRecord.StatusName == "battery_status")
                    {
                        _dbPowerStatuses.UpdatePowerBoardTable("Battery_Status", ConvertBatteryStatusToString(Convert.ToInt32(statusRecord.Value)));
                        // Update exam time
                        if (Convert.ToInt32(statusRecord.Value) == (int)MyResources.BatteryStatus.BATTERY_TEST_OK)
                        {
                            // Written only when the status equals BATTERY_TEST_OK, using the local
                            // clock.
                            _dbPowerStatuses.UpdatePowerBoardTable("battery_exam_time", DateTime.Now.ToString());
                        }
                    }

                }

                // And Calculate Battery percentage
                try
                {
                    // If the percentage update fails, it is logged and the cycle carries on, so
                    // the LED and web updates still run.
                    int nPercentage = Convert.ToInt32(CalculateBatteryPercentage(dVoltage, nMainPowerExists));
                    _dbPowerStatuses.UpdatePowerBoardTable("Battery_Percentage", nPercentage.ToString());
                    ErrorHandler.DebugMessage("Power Status Job @@@@@@@@ Update PowerBoard precent value is " + nPercentage);
                }

                catch (Exception ex)
                {
                    ErrorHandler.ProcessException(ex);
                }

                if (nMainPowerExists == 0) // Meaning it is connected to LOCAL time which could turn out to be useless data after power is back.
                {
                    _dbPowerStatuses.UpdatePowerBoardTable("Time", DateTime.Now.ToString());
                }

                // Update hardware profile - for some reason in the old CommunicatorI the hardware profile was updated by the Power Status Job 
                DbHardwareProfile dbHardwareProfile = ObjectFactory.CreateType<DbHardwareProfile>();
                // The same internet check picks the green or red server LED and stores Email and
                // PushNotification as "True" or "False".
                if (Extensions.CheckNet() == true) // Connected to the Internet
                {
                    ErrorHandler.DebugMessage("Leds Update Led in power board - Internet is connected");
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(MyResources.LedsCommand.enLedGreen, MyResources.LedsValue.enLedOnConnectedServer);

                    dbHardwareProfile.UpdateHardwareProfileTable("Email", Convert.ToString(true));
                    dbHardwareProfile.UpdateHardwareProfileTable("PushNotification", Convert.ToString(true));
                }
                else
                {
                    ErrorHandler.DebugMessage("Leds Update Led in power board Internet is NOT connected");
                    ServerCommunicateWithPowerBoard.Instance.LedsControll(MyResources.LedsCommand.enLedRed, MyResources.LedsValue.enLedOnConnectedServer);

                    dbHardwareProfile.UpdateHardwareProfileTable("Email", Convert.ToString(false));
                    dbHardwareProfile.UpdateHardwareProfileTable("PushNotification", Convert.ToString(false));
                }
              
                ErrorHandler.DebugMessage("Power Status Job Got " + _rawPowerStatuses.Count + " statuses from Power parser ");

                ErrorHandler.DebugMessage("Update Web App with power board data");
                // Both tables are pushed only after all of this cycle's updates to them have been
                // written.
                ClsConnectToWebApp.SetPowerManagmentToWebApp();
                ClsConnectToWebApp.SetHardwareProfileToWebApp();
                var powerBoardVersion = new PowerBoardVersion();

                // Modem initialization runs on every cycle, after the web updates; if it throws,
                // the outer catch logs the failure.
                LineModemContext.Instance.InitializeModem();
            }

            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Power Status Job one cycle failed. " + ex.ToString());
            }
        }
    }
}
