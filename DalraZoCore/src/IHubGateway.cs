/*
 * Declares delegate signatures for change notifications. Every one takes a list of string
 * connection IDs as its last parameter, and GatewayStateChangedHandler takes nothing else.
 */
using System;
using System.Collections.Generic;
using Velvono.Interfaces.Models;
using DalraZo.Contract;

namespace DalraZo.Core
{
    /// <summary>
    /// The house is identified by an int number, and a single menu item is passed.
    /// </summary>
    public delegate void MenuChangedHandler(int prmHouseNumber, clsMenuItem prmMenu, List<string> connectionIds);
    /// <summary>
    /// The growth day, growth time and house status are all passed as strings, not as dates or
    /// numbers.
    /// </summary>
    public delegate void GrowthTimeChangedHandler(string prmGrowthDay,String prmGrowthTime, string prmHouseStatus ,List<string> connectionIds);
    public delegate void AlarmChangedHandler(List<AlarmData> prmLstAlarms, List<string> connectionIds);
    public delegate void GatewayStateChangedHandler(List<string> connectionIds);
    public delegate void SystemStateChangedHandler(eSystemStates prmEnumNewState, List<string> connectionIds);
    public delegate void UnifiedDashboardDataChangedHandler(clsResponseUnifiedDashboardData prmUnifiedDashboardData, List<string> prmConnectionIds);
    public delegate void SystemNotificationHandler(List<clsSystemNotification> prmLstNotification, List<string> connectionIds);
}
