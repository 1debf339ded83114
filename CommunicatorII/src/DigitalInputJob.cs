/*
 * Polls eight digital inputs on each run, turns each active input into a pending external alarm of
 * type 195, and repeats that alarm at a per-input interval until the input clears.
 * DigitalInputJob.Execute reads the input byte, applies each configured input's NC/NO inversion,
 * and adds or drops entries in the static DigitalInputHolder dictionary. That dictionary keeps
 * pending alarms across runs and lets GetTextByDINumber look up an input's message.
 * DigitalInputAlarm holds one input's message, delay and next sending time.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bootstrapper;
using CommunicatorIICommon;
using Quartz;

namespace CommunicatorII
{
    public static class DigitalInputHolder
    {
        /// <summary>
        /// Returns the message of the first pending alarm whose DI number matches. It returns an
        /// empty string if none matches or if the lookup throws.
        /// </summary>
        public static string GetTextByDINumber(int DI)
        {
            try
            {
                string strText = string.Empty;
                DigitalInputAlarm alarm = DigitalInputActiveAlarms.Values.FirstOrDefault(one => one.GetDI() == DI);
                if (alarm != null)
                {
                    strText = alarm.GetText();
                }

                return strText;
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                return string.Empty;
            }
        }
        /// <summary>
        /// Keyed by input position 1 to 8, which follows the bit order of the input byte with the
        /// most significant bit first; the static dictionary keeps its contents across job runs.
        /// </summary>
        public static Dictionary<int, DigitalInputAlarm> DigitalInputActiveAlarms = new Dictionary<int, DigitalInputAlarm>();
    }

    public class DigitalInputAlarm
    {
        public int GetDelayBeforeNotification()
        {
            return m_DelayBeforeNotification;
        }

        public string GetText()
        {
            return m_strTextMessage;
        }

        /// <summary>
        /// Reset after each send so the alarm repeats every DelayBeforeNotification seconds.
        /// </summary>
        public void SetFutureTime(DateTime FutureTime)
        {
            m_TimeToSending = FutureTime;
        }

        public int GetDI()
        {
            return m_DI_Number;
        }

        public DateTime GetSendingTime()
        {
            
            return m_TimeToSending;
        }

        private readonly int m_DI_Number;
        private readonly string m_strTextMessage;
        private readonly int m_DelayBeforeNotification;
        private readonly int m_AllowRest;
        private readonly int m_Active;
        private DateTime m_TimeToSending;
        public DigitalInputAlarm(   int DINumber,  string TextMessage,  int DelayBeforeNotification,
                                    int AllowReset, int Active, DateTime FutureTime)
        {
            m_DI_Number                     = DINumber;
            m_strTextMessage                = TextMessage;
            m_DelayBeforeNotification       = DelayBeforeNotification;
            m_AllowRest                     = AllowReset;
            m_Active                        = Active;
            m_TimeToSending                 = FutureTime;

        }

    }
    public class DigitalInputJob : IJob
    {
        private const int ExternalAlarmId = 195;

        public void Execute(IJobExecutionContext context)
        {
            try
            {
                var power = new PowerDigitalIn();
                string strTemp = power.GetDigitalInputValue();
                // GetDigitalInputValue must give a decimal string from 0 to 255, or Convert.ToByte
                // throws and the run is logged and abandoned. For example, "5" becomes "00000101".
                byte[] aa = { Convert.ToByte(strTemp) };
                string strValue = string.Join(" ", aa.Select(x => Convert.ToString(x, 2).PadLeft(8, '0')));
                char[] result = new char[8];
                DbDigitalInput dbDI = ObjectFactory.CreateType<DbDigitalInput>();
                int Count = 0;
                // Configured inputs are paired with bit characters by their enumeration order: the
                // first row gets the leftmost bit and key 1.
                foreach (DigitalInput digitalInput in dbDI)
                {
                    // XOR of the bit character with NC_NO: '0' is 0x30, so with NC_NO 1 a '0'
                    // becomes '1' (0x31) and a '1' becomes '0', inverting the input. With NC_NO 0
                    // the bit is used as read.
                    result[Count] = (char)(strValue[Count] ^ (char)digitalInput.NC_NO);
                    if (result[Count] == '1' && digitalInput.Active == 1)
                    {
                        // Only a new activation adds an entry, so a still-active input keeps its
                        // original due time. The first alarm waits DelayBeforeNotification
                        // seconds.
                        if (!DigitalInputHolder.DigitalInputActiveAlarms.ContainsKey(Count +1))
                            DigitalInputHolder.DigitalInputActiveAlarms[Count+1] = new DigitalInputAlarm(digitalInput.DI_Number, digitalInput.TextMessage, 
                                                                                                    digitalInput.DelayBeforeNotification, digitalInput.AllowToReset,
                                                                                                    digitalInput.Active, DateTime.Now.AddSeconds(digitalInput.DelayBeforeNotification));
                    }
                    else
                    {
                        // An input that is inactive or cleared and still has a pending entry gets
                        // its type-195 alarm for that DI number disabled. Its entry is removed so
                        // the input can re-arm later.
                        if (DigitalInputHolder.DigitalInputActiveAlarms.ContainsKey(Count + 1))
                        {
                            var dbActiveAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
                            var audProscessed = new ActiveAlarmsTable(new ProcessedAlarmRecord(new RawAlarmRecord(ExternalAlarmId, DigitalInputHolder.DigitalInputActiveAlarms[Count + 1].GetDI())));
                            dbActiveAlarms.DisableAlarm(audProscessed, HistoryTable.DisabledMode.DisabledByOperator);
                            DigitalInputHolder.DigitalInputActiveAlarms.Remove(Count + 1);
                        }
                    }
                    Count++;
                }

                if (DigitalInputHolder.DigitalInputActiveAlarms.Count > 0)
                {
                    foreach (KeyValuePair<int, DigitalInputAlarm> element in DigitalInputHolder.DigitalInputActiveAlarms)
                    {
                        DigitalInputAlarm Temp = element.Value;
                        // Due alarms are inserted or updated, then rescheduled. For example, with
                        // a delay of 30, the alarm fires 30 s after activation and then every 30 s
                        // while the input stays active.
                        if (Temp.GetSendingTime() <= DateTime.Now)
                        {
                            CreateAlarm(Temp.GetDI());
                            Temp.SetFutureTime(DateTime.Now.AddSeconds(Temp.GetDelayBeforeNotification()));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }
           
        }
        /// <summary>
        /// Logs and swallows its own failures, so one failed insert does not stop the remaining due
        /// alarms in the loop.
        /// </summary>
        private void CreateAlarm(int nAlarmAttribute)
        {
            try
            {
                var dbActiveAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
                ErrorHandler.InfoMessage("External alarm Create alarm number 195 external alarm DI number " + nAlarmAttribute);
                var audRaw       = new RawAlarmRecord(ExternalAlarmId, nAlarmAttribute);
                var audProscessed = new ProcessedAlarmRecord(audRaw);
                dbActiveAlarms.InsertOrUpdateRawAlarm(audProscessed);
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Failed to create externa alarm " + ex);
            }
        }
    }
}
