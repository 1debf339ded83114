/*
 * Handles one cycle of SMS requests. It first answers operators' status requests with the current
 * active statuses of the controllers they named. It then sends the disable requests, moves the
 * active alarms of disabled controllers to history, and reports these alarms and the failed
 * controllers in one batch. The data fields are loaded only by Execute, so the helpers work only
 * when called from it.
 */
using System;
using System.Collections.Generic;
using CommunicatorIICommon;
using Quartz;

using Bootstrap;

namespace CommunicatorII
{

    public class RequestJob : IJob
    {
        private readonly SmsResponseMessages _messages = new SmsResponseMessages();

        private IEnumerable<HousesTable> _houses;
        private DbActiveAlarmsExtended _activeAlarms;
        private DbActiveStatusesExtended _activeStatuses;
        private SmsDisabledControllersExtended _smsDisabledControllers;

        /// <summary>
        /// A controller without a matching house gives an empty message set.
        /// </summary>
        private StatusMessages PrepareMessage(string controller)
        {
            StatusMessages newMessages = new StatusMessages();
            HousesTable table = _houses.GetHouse(controller);

            if (table != null)
            {
                _activeStatuses.GetStatusesForHouse(table).ForEach(one =>
                {
                    newMessages.Add(one);
                });
            }

            return newMessages;
        }

        /// <summary>
        /// Only the last 9 characters are compared, so a 12-digit number keeps its final 9, and
        /// stored SMS numbers must be in that form to match. The first operator that matches
        /// decides, and only StatusReportMember equal to 1 allows the message; an unknown number is
        /// refused.
        /// </summary>
        private bool IsOperatorAllowedToReceiveStatusMessage(string SMSCheckedphoneNumber)
        {
            if (SMSCheckedphoneNumber.Length > 9)
                SMSCheckedphoneNumber = SMSCheckedphoneNumber.Substring(SMSCheckedphoneNumber.Length - 9);
            foreach (var check in ObjectFactory.CreateType<DbOperators>())
            {
                if (check.SMSNumber == SMSCheckedphoneNumber)
                {
                    if (check.StatusReportMember == 1)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            return false;
        }

        private void SendStatusResponses()
        {
            SmsRequests smsRequests = ObjectFactory.CreateType<SmsRequests>();
            DbEvents dbEvents = ObjectFactory.CreateType<DbEvents>();

            foreach (var phone in smsRequests.Phones)
            {
                StatusMessages newMessages = new StatusMessages();
                // The request goes into the event log before the permission check, so refused
                // requests are logged too.
                dbEvents.AddSmsStatusRequest(phone, smsRequests[phone]);
                if (!IsOperatorAllowedToReceiveStatusMessage(phone))
                {
                    ErrorHandler.DebugMessage(string.Format("Operator {0} is not allowed to receive status messages.", phone));
                    continue;
                }
                foreach (var controller in smsRequests[phone])
                {
                    // The statuses for all requested controllers are combined, so each allowed
                    // phone gets one send.
                    newMessages += PrepareMessage(controller);
                }
                newMessages.SendMessages(phone);
            }
        }

        /// <summary>
        /// Each pair's key is passed with every alarm of that pair's controllers, so the report and
        /// the history entry go under it.
        /// </summary>
        private void MoveDisabledActiveAlarmsToHistory()
        {
            foreach (var pair in _smsDisabledControllers.Disabled)
            {
                foreach (var controller in pair.Value)
                {
                    HousesTable table = _houses.GetHouse(controller);
                    foreach (ActiveAlarmsTable activeAlarm in _activeAlarms.GetAlarmsForHouse(table))
                    {
                        ErrorHandler.DebugMessage("Reset alarm delete alarms from activeAlarms table for controller number " + controller);

                        _messages.AddDisabledAlarm(pair.Key, activeAlarm, controller);
                        // The alarm is disabled with the operator mode right after it is added to
                        // the report.
                        _activeAlarms.DisableAlarm(activeAlarm, HistoryTable.DisabledMode.DisabledByOperator);
                    }
                }
            }
        }

        private void AddFailedControllersToResponse()
        {
            _smsDisabledControllers.Failed.ForEach(pair =>
            {
                pair.Value.ForEach(controller =>
                {
                    _messages.AddFailedController(pair.Key, controller);
                });
            });
        }

        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("Request Job one cycle.");
            try
            {
                _activeStatuses = ObjectFactory.CreateType<DbActiveStatusesExtended>();
                DbHouses dbHouses = ObjectFactory.CreateType<DbHouses>();
                _houses = dbHouses.GetActiveRooms();

                SendStatusResponses();//It does not touch _messages

                _activeAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
                _smsDisabledControllers = ObjectFactory.CreateType<SmsDisabledControllersExtended>();
                // Send is called before its Disabled and Failed collections are read below.
                _smsDisabledControllers.Send();

                MoveDisabledActiveAlarmsToHistory();
                AddFailedControllersToResponse();
                // One send covers both the disabled alarms and the failed controllers.
                _messages.SendMessages();
            }
            catch (Exception ex)
            {
                ErrorHandler.DebugMessage("Request Job one cycle failed.");
                ErrorHandler.ProcessException(ex);
            }
        }
    }
}
