/*
 * Holds the single line modem state machine. One shared instance keeps the current state plus the
 * call data that the states read back through getters: telephone number, operator, messages per
 * controller and the test-call flag. CreatePhoneCall and CreateTestCall serialize calls through an
 * auto-reset event, store the call data, then poll until the state is Ready and run its DoAction.
 * InitializeModem runs the Preliminary state's DoAction on a background task, guarded by a static
 * mutex, and flags the modem disabled in the hardware profile while that runs. States switch the
 * machine with SetNewState and log through InsertStringToEventsTable.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using CommunicatorIICommon;
using System.Threading.Tasks;

namespace CommunicatorII.LineModem
{
    public class LineModemContext
    {
        private static LineModemContext instance;
        private static object syncRoot = new Object();
        /// <summary>
        /// Created signaled, so the first call passes straight through. Each successful WaitOne
        /// resets it, and the Set in each call's finally lets the next caller in.
        /// </summary>
        private AutoResetEvent  m_EventSyncBetweenCalls = new AutoResetEvent(true);
        private bool m_bIsTestCall;
        /// <summary>
        /// Static and shared by every InitializeModem task, so only one modem query runs at a time.
        /// </summary>
        static private Mutex mutSyncInitModem = new Mutex(false);
        /// <summary>
        /// Replaced by states through SetNewState. Every dispatch below compares the exact runtime
        /// type, so a subclass of Ready or Preliminary would not match.
        /// </summary>
        LineModemState CurrentState;
        private string m_strTelNumber = string.Empty;
        private OperatorsTable m_CurrentOperator;
        private Dictionary<string, string> m_MessagesDivideByControllers;
        private object _lockObject = new object();
        private DbEvents _dbEvents;
        
        /// <summary>
        /// Private so instances come only from Instance; the machine starts in Preliminary.
        /// </summary>
        LineModemContext()
        {
            CurrentState = new Preliminary();
            ErrorHandler.DebugMessage("LineModem Inside LineModemConstructor creating the preliminary state");
        }

        public static LineModemContext Instance
        {
            get
            {
                // Double-checked locking: the outer check skips the lock once the instance exists,
                // and the inner one stops two threads that both saw null from each creating one.
                if (instance == null)
                {
                    lock (syncRoot)
                    {
                        if (instance == null)
                            instance = new LineModemContext();
                    }
                }
                return instance;
            }
        }

        public void SetNewState(LineModemState newState)
        {
            ErrorHandler.DebugMessage("LineModem*************************   Set new state for line moden " + newState.GetType().ToString());
            CurrentState = newState;
        }
        
        public string GetTelNumber()
        {
            return (m_strTelNumber);
        }

        public Dictionary<string, string> GetMessagesDictionary()
        {
            return (m_MessagesDivideByControllers);
        }

        public OperatorsTable GetOperator()
        {
            return (m_CurrentOperator);
        }

        public void SetOperator(OperatorsTable CurrentOperator)
        {
            m_CurrentOperator = CurrentOperator;
        }

        public LineModemState GetState()
        {
            return (CurrentState);
        }

        public void InitializeModem()
        {
            // Runs on a thread-pool task, so the caller returns at once and does not learn whether
            // initialization succeeded.
            Task.Factory.StartNew(() =>
                {
                if (CurrentState.GetType() == typeof(Ready))
                {
                    ErrorHandler.DebugMessage("LineModem doing Initialize modem Already in ready state");

                }
                else if (CurrentState.GetType() == typeof(Preliminary))
                {
                    ErrorHandler.DebugMessage("LineModem doing Initialize modem state is preliminary");


                    // A 100 ms wait: if another task holds the mutex, this request is dropped
                    // rather than queued.
                    if (mutSyncInitModem.WaitOne(100) == false)
                    {
                        ErrorHandler.InfoMessage("LineModem Already in process of query the modem do nothing, return.");
                        return;
                    }
                    
                    ErrorHandler.DebugMessage("LineModem doing Initialize modem start to query the modem for status");

                    try
                    {
                    // The modem is flagged disabled while the Preliminary state runs. If DoAction
                    // throws, the re-enable is skipped, but the finally still releases the mutex
                    // on the same thread that acquired it, as Mutex requires.
                    UpdateDBSetLineModemEnableDIsable(false);
                        
                    CurrentState.DoAction(this);
                    
                    UpdateDBSetLineModemEnableDIsable(true);
                    }
                    finally
                    {

                    ErrorHandler.DebugMessage("LineModem Finished initialized modem release mutex");

                    mutSyncInitModem.ReleaseMutex();
                    }
                }
                else 
                {
                    ErrorHandler.DebugMessage("LineModem Ilegal request we were asked to do initialize for modem but we are not in preliminary state we are in ." + CurrentState.GetType().ToString());   
                }

            });
        }

        /// <summary>
        /// Convert.ToString on a bool writes "True" or "False" into the LineModem hardware profile
        /// row, then the profile is pushed to the web app.
        /// </summary>
        private void UpdateDBSetLineModemEnableDIsable(bool bState)
        {
            DbHardwareProfile dbHwProfiles = ObjectFactory.CreateType<DbHardwareProfile>(); 
            dbHwProfiles.UpdateHardwareProfileTable("LineModem", Convert.ToString(bState)); 
            // update the web app about this changes
            ClsConnectToWebApp.SetHardwareProfileToWebApp();
        }
        // to know if the Line modem status is in "ready", which means that the line modem is not in conversation and ready for the form seived
        public bool bIsLineModemReadyForMakingaCall()
        {
            if (CurrentState.GetType() == typeof(Ready))
                return (true);

            return (false);
        }

        // make a test phone call
        public void CreateTestCall(string TelNumber)
        {
            ErrorHandler.DebugMessage("LineModem Inside CreateTestCall wait for another call to end");
            // An empty number returns before the event is taken, so the next caller is not
            // blocked.
            if (string.IsNullOrEmpty(TelNumber))
            {
                ErrorHandler.DebugMessage("LineModem Inside CreateTestCall Tel number is empty return");
                return;
            }

            // Waits at most 60 seconds (60*1000 ms) for the previous call; on timeout nothing is
            // changed.
            if (m_EventSyncBetweenCalls.WaitOne(60*1000) == false)
            {
                ErrorHandler.ErrorMessage("LineModem Inside CreateTestCall Failed to catch the event m_EventSyncBetweenCalls Exit the request");
                return;
            }

            ErrorHandler.DebugMessage("LineModem Inside CreateTestCall continue to make the phone call");

            m_strTelNumber = TelNumber;
            m_bIsTestCall = true;
            // 10 attempts with 2-second sleeps give Ready about 20 seconds to appear. Every state
            // other than Ready only waits and counts down.
            int nCounter = 10;
            try
            {
            do
            {
                if (CurrentState.GetType() == typeof(Ready))
                {
                    ErrorHandler.DebugMessage("LineModem Inside CreateTestCall and state id ready");
                    CurrentState.DoAction(this);
                    ErrorHandler.DebugMessage("LineModem Inside CreateTestCall Release the event m_EventSyncBetweenCalls ");
                    // Setting the event here and again in finally leaves a single signal, because
                    // an AutoResetEvent does not count repeated sets.
                    m_EventSyncBetweenCalls.Set();
                    break;
                }
                else if (CurrentState.GetType() == typeof(Preliminary))
                {
                    ErrorHandler.DebugMessage("LineModem Inside CreateTestCall and state is preliminary, wait 2 seconds and retry");
                    System.Threading.Thread.Sleep(2000);
                    nCounter--;
                }
                else if (CurrentState.GetType() != typeof(Ready))
                {
                    ErrorHandler.DebugMessage("LineModem Ilegal request we were asked to create phone call but we are not in ready state we are in state." + CurrentState.GetType().ToString()+ " Cancel the call");
                    ErrorHandler.DebugMessage("LineModem Ilegal we wait 30 seconds until we out");
                    
                    System.Threading.Thread.Sleep(2000);
                    nCounter--;
                }
            } while (nCounter > 0);

            }
            finally
            {
            ErrorHandler.DebugMessage("LineModem release the SysncBetweenCalls event from the test call");
            m_EventSyncBetweenCalls.Set();
            }
        }

        /// <summary>
        /// Returns the flag set by the latest CreateTestCall (true) or CreatePhoneCall (false); it
        /// is false before either runs.
        /// </summary>
        public bool GetIsTestCall()
        {
            if (m_bIsTestCall)
            {
                ErrorHandler.DebugMessage("LineModem m_bIsTestCall is true ");

            }
            else
                ErrorHandler.DebugMessage("LineModem m_bIsTestCall is false ");

            return (m_bIsTestCall);
        }

        public void ClearMessages()
        {
        
            try
            {
                // If no dictionary has been set yet, the resulting NullReferenceException is
                // logged instead of thrown.
                m_MessagesDivideByControllers.Clear();
                
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }
        }

        public void UpdateMessagesWhenHavingIncomingCall(Dictionary<string, string> MessagesDivideByControllers)
        {
            // The caller's dictionary is kept by reference, so ClearMessages empties the caller's
            // instance as well.
            m_MessagesDivideByControllers = MessagesDivideByControllers;
        }

        public void CreatePhoneCall(string TelNumber, Dictionary<string, string> MessagesDivideByControllers, OperatorsTable CurrentOperator)
        {

            if (string.IsNullOrEmpty(TelNumber))
            {
                ErrorHandler.DebugMessage("LineModem Inside CreatePhoneCall Tel number is empty return");
                return;
            }
            ErrorHandler.DebugMessage("LineModem Inside CreatePhoneCall wait for another call to end");
            
            // Int32.MaxValue milliseconds is about 24.8 days, so in practice this waits until the
            // previous call releases the event; the result is not checked.
            m_EventSyncBetweenCalls.WaitOne(Int32.MaxValue);
            
            ErrorHandler.DebugMessage("LineModem Inside CreatePhoneCall continue to make the phone call");
            
            // Call data is stored before the state loop so the running states can read it through
            // the getters, as Calling does with GetTelNumber.
            m_bIsTestCall = false;
            m_strTelNumber = TelNumber;
            m_MessagesDivideByControllers = MessagesDivideByControllers;
            m_CurrentOperator = CurrentOperator;
            
            // 15 attempts of 2 seconds give the modem about 30 seconds to reach Ready.
            int nCounter = 15;
            try
            {
            do
            {
                if (CurrentState.GetType() == typeof(Ready))
                {
                    ErrorHandler.DebugMessage("LineModem Inside CreatePhoneCall and state id ready");
                    CurrentState.DoAction(this);
                    ErrorHandler.DebugMessage("LineModem Inside CreatePhoneCall Release the event m_EventSyncBetweenCalls ");
                    m_EventSyncBetweenCalls.Set();
                    break;
                }
                else if (CurrentState.GetType() == typeof(Preliminary))
                {
                    ErrorHandler.DebugMessage("LineModem Inside CreatePhoneCall and state is preliminary, wait 2 seconds and retry");
                    System.Threading.Thread.Sleep(2000);
                    nCounter--;
                }
                else
                {

                    // This branch changes no state; like the Preliminary branch, it only waits and
                    // counts down.
                    System.Threading.Thread.Sleep(2000);
                    nCounter--;
                    ErrorHandler.DebugMessage("LineModem Ilegal request we were asked to create phone call but we are not in ready state we are in state." + CurrentState.GetType().ToString() + " Go to preliminary state");
                    ErrorHandler.DebugMessage("LineModem Ilegal request wait 2 seconds and retry");
                }
            } while (nCounter > 0);

            }
            finally
            {
            ErrorHandler.DebugMessage("LineModem release the SysncBetweenCalls event from the AlarmsCall");
            m_EventSyncBetweenCalls.Set();
            }
        
        }

        public void InsertStringToEventsTable(string strToEnter)
        {
            // The lock serializes inserts from concurrent callers, since _dbEvents is a shared
            // field replaced on every insert.
            lock (_lockObject)
            {
                try
                {
                    _dbEvents = new DbEvents();
                    // Single quotes become double quotes, so it's becomes it"s, and each CRLF
                    // gains a leading space before the text is stored. Failures are only logged.
                    strToEnter = strToEnter.Replace("'", @"""");
                    strToEnter = strToEnter.Replace("\r\n", " \r\n");

                    _dbEvents.AddToTable(strToEnter);
                }
                catch (Exception err)
                {
                    ErrorHandler.ErrorMessage("Failed to insert Line modem data to dbEvents table" + err.ToString());
                }
            }
        }

    }
}
