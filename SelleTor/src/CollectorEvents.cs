/*
 * Relays collector and tester notifications to subscribers through two static events, so code
 * inside the assembly can report progress without holding a reference to any listener. Each event
 * has a raise method that takes a ready argument object and an overload that builds one from loose
 * values.
 */
using SelleTor.Model;
using System;
using System.Collections.Generic;

namespace SelleTor
{
    public static class CollectorEvents
    {
        public static event EventHandler<CollectorNotificationEventArgs> CollectorNotification;

        public static event EventHandler<NotifyGuiEventArgs> TesterNotification;

        internal static void RaiseTesterNotificationEvent(object sender, NotifyGuiEventArgs eventargs)
        {
            // The null-conditional invoke makes raising a no-op when nothing is subscribed.
            TesterNotification?.Invoke(sender, eventargs);
        }

        internal static void RaiseTesterNotificationEvent(object sender, string info, Dictionary<int, Dictionary<int, string>> historyTablesPerHouse)
        {
            TesterNotification?.Invoke(sender,
                new NotifyGuiEventArgs()
                {
                    Info = info,
                    HistoryTablesPerHouse = historyTablesPerHouse
                });
        }

        internal static void RaiseCollectorNotificationEvent(object sender, CollectorNotificationEventArgs eventargs)
        {
            CollectorNotification?.Invoke(sender, eventargs);
        }
        /// <summary>
        /// Each call builds a new args object with these values.
        /// </summary>
        internal static void RaiseCollectorNotificationEvent(object sender, CollectTypeEnum collectType, string message, bool success, CollectStateEnum collectState, string fileName)
        {
            CollectorNotification?.Invoke(sender,
                new CollectorNotificationEventArgs()
                {
                    CollectType = collectType,
                    Message = message,
                    Success = success,
                    CollectState = collectState,
                    FileName = fileName
                });
        }

    }
}
