/*
 * Pushes controller and system events from server code to every browser connected to the
 * NotificationsServices SignalR hub. Each public method gets the hub context from GlobalHost on
 * each call, keeps no state of its own, and calls one client-side callback on Clients.All with its
 * argument, so the calls can come in any order. The callback names are resolved at run time, so a
 * name that does not match the client script gives no compile-time error.
 */
using Microsoft.AspNet.SignalR;
using Velvono.Interfaces.Models;
using DalraZo.Contract;
using System.Collections.Generic;
using System;
using DalraZo.Core;

namespace DalraZo.WebSite.Services
{
    public static class clsTouchControllerNotifications
    {
        public static void OnSystemStateChanged(eSystemStates prmEnumNewState)
        {
                var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
                // Clients.All is dynamic, so the name onSystemStateChanged must match the handler
                // registered on the client hub proxy.
                context.Clients.All.onSystemStateChanged(prmEnumNewState);
        }
        public static void OnSystemNotification(List<clsSystemNotification> prmLsNotification)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onSystemNotification(prmLsNotification);
        }
        public static void OnMenuChange(clsMenuItem prmMenu)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onMenuChanged(prmMenu);

        }

        public static void OnControllerStatusChanged(clsControllerStatusResponse prmControllerStatusResponse)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onControllerStatusChanged(prmControllerStatusResponse);
        }

        public static void OnControllerDTChanged(clsOverviewStatus prmOverviewStatus)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();

            // Rebuilds the controller time with seconds set to zero and milliseconds dropped, so
            // 14:07:59.800 becomes 14:07:00.
            DateTime dtMinute = new DateTime(prmOverviewStatus.ControllerDT.Year, prmOverviewStatus.ControllerDT.Month, prmOverviewStatus.ControllerDT.Day, prmOverviewStatus.ControllerDT.Hour, prmOverviewStatus.ControllerDT.Minute, 0);

            // Calls the client callback onGrowthTimeChanged, not onControllerDTChanged, with three
            // arguments: growth day, the time as a 24-hour "HH:mm" string such as "14:07", and
            // house status.
            context.Clients.All.onGrowthTimeChanged(prmOverviewStatus.GrowthDay, dtMinute.ToString("HH:mm"), prmOverviewStatus.HouseStatus);
        }

        public static void OnAlarmChanged(List<AlarmData> prmLstAlarms)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onAlarmChanged(prmLstAlarms);
        }

        public static void OnTempReminderMsgShow(clsTempReminderStatus prmTempReminderMsg)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onTempReminderMsgShow(prmTempReminderMsg);
        }

        public static void OnWarningMsgShow(clsWarningStatus prmWarningMsg)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onWarningMsgShow(prmWarningMsg);
        }

        public static void OnSwitchesChanged(clsSwitchesChangedResponse prmSwitchesChangedResponse)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onSwitchesChanged(prmSwitchesChangedResponse);
        }

        /// <summary>
        /// The lock result goes to all connected clients, not only to the connection that asked for
        /// the lock.
        /// </summary>
        public static void OnSystemLockedOK(bool prmResult)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onSystemLockedOK(prmResult);
        }
        /// <summary>
        /// Uses a separate client callback from the lock result, so clients tell unlock from lock
        /// by the callback name and not by the bool value.
        /// </summary>
        public static void OnSystemUnLockedOK(bool prmResult)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onSystemUnLockedOK(prmResult);
        }

        public static void OnUnitsChanged(Dictionary<string, string> prmDicUintsSigns)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onUnitsChanged(prmDicUintsSigns);
        }

        /// <summary>
        /// Every scan-progress call sends a message to all clients, so frequent progress reports
        /// mean frequent broadcasts.
        /// </summary>
        public static void OnScanProgress(clsHouseScanResults prmHouseScanResults)
        {
            var context = GlobalHost.ConnectionManager.GetHubContext<NotificationsServices>();
            context.Clients.All.onScanProgress(prmHouseScanResults);
        }


    }
}
