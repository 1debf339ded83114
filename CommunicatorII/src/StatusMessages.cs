using System.Collections.Generic;
using System.Linq;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>
    /// The status report: the statuses of each controller under its header, sent by SMS to the operator who asked
    /// for it, or to every status manager.
    /// </summary>
    public class StatusMessages : MainFlowMessages
    {
        public StatusMessages()
        {
            Title = "Header_Status";
        }

        private GeneralMessage For(string universalId, string time)
        {
            if (!m_Messages.ContainsKey(universalId))
                m_Messages[universalId] = new GeneralMessage(universalId, time, Title);
            return m_Messages[universalId];
        }

        private static string Line(int type, string value)
        {
            return ObjectFactory.CreateType<DbStatusTypes>().TypeName(type) + " = " + value;
        }

        public void Add(ProcessedStatusRecord record)
        {
            string universalId = DbHouseStaticMethods.GetUniversalId(ObjectFactory.CreateType<DbHouses>(), record.HouseId) ?? "0";
            For(universalId, record.Time).AddText(Line(record.TypeId, record.Value));
        }

        public void Add(ActiveStatusesTable status)
        {
            string universalId = DbHouseStaticMethods.GetUniversalId(ObjectFactory.CreateType<DbHouses>(), status.HouseId) ?? "0";
            For(universalId, status.Time).AddText(Line(status.Type, status.Value));
        }

        public static StatusMessages operator +(StatusMessages messages, StatusMessages added)
        {
            foreach (var pair in added.m_Messages)
                messages.m_Messages[pair.Key] = pair.Value;
            return messages;
        }

        /// <summary>To the operator who asked, by SMS.</summary>
        public void SendMessages(string phone)
        {
            string text = GetString();
            if (text.Length == 0)
                text = "Header_Status" + System.Environment.NewLine + "No statuses";
            AsyncConectorJob.SendSms(text, phone);
        }

        /// <summary>To every operator who is a status manager.</summary>
        public void SendMessages()
        {
            var managers = new HashSet<int>(ObjectFactory.CreateType<DbStatusManagers>().Select(one => one.OperatorID));
            m_dbSuitableOperators = ObjectFactory.CreateType<DbOperators>().Where(one => managers.Contains(one.ID)).ToList();
            AsyncConectorJob.SendAddedMessages(m_dbSuitableOperators, GetString());
        }
    }

    /// <summary>
    /// The answers to the reset commands that came by SMS: for each phone, the alarms that were reset and the
    /// controllers that could not be.
    /// </summary>
    public class SmsResponseMessages
    {
        private readonly Dictionary<string, List<string>> _lines = new Dictionary<string, List<string>>();

        private void AddLine(string phone, string line)
        {
            if (!_lines.ContainsKey(phone))
                _lines[phone] = new List<string>();
            _lines[phone].Add(line);
        }

        public void AddDisabledAlarm(string phone, ActiveAlarmsTable alarm, string controller)
        {
            AddLine(phone, "Controller " + controller + ": reset " + ObjectFactory.AlarmsNames.PrepareAddMessage(alarm));
        }

        public void AddFailedController(string phone, string controller)
        {
            AddLine(phone, "Controller " + controller + ": reset failed");
        }

        public void SendMessages()
        {
            foreach (var pair in _lines)
                AsyncConectorJob.SendSms(string.Join(System.Environment.NewLine, pair.Value), pair.Key);
            _lines.Clear();
        }
    }
}
