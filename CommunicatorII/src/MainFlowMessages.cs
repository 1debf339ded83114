/*
 * Base for the message builders of the main flow: subclasses collect one GeneralMessage per
 * universal ID in m_Messages, set Title, and use the operator list. GetString joins the finished
 * messages into one text.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace CommunicatorII
{
    public abstract class MainFlowMessages
    {
        protected IEnumerable<OperatorsTable> m_dbSuitableOperators;

        /// <summary>
        /// Key is universalId, Value is GeneralMessage
        /// </summary>
        protected readonly Dictionary<string, GeneralMessage> m_Messages =
            new Dictionary<string, GeneralMessage>();

        /// <summary>
        /// title for all messages
        /// </summary>
        protected string Title = String.Empty;

        protected MainFlowMessages()
        {
        }

        public string GetString()
        {
            if (m_Messages.Count == 0)
            {
                return String.Empty;
            }
            // Concatenates each message's full text in the dictionary's enumeration order, with no
            // separator added between messages.
            return m_Messages.Aggregate(String.Empty,
                (current, message) => current + message.Value.MessageString);
        }
    }
}
