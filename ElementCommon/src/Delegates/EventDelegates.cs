/*
 * Delegate signatures for the program's alarm, menu, scan, site and notification events. Most
 * carry a house and room number before the payload; the site-wide ones pass dictionaries keyed by
 * int.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Velvono.Interfaces.Models;
using AlarmData = Element.Common.Models.AlarmData;

namespace Element.Common.Delegates
{
    public delegate void OnAlarmChangedEventHandler(int houseNumber, int roomNumber, List<AlarmData> lsAlarm);

    public delegate void OnMenuChangeEventHandler(int houseNumber, int roomNumber, MenuItem menu);

    public delegate void OnScanProgressEventHandler(int houseNumber, int roomNumber, HouseScan houseScan);

    public delegate void OnSiteControllersReadyEventHandler(Dictionary<int, ControllerLayout> siteControllers);

    public delegate void OnSiteMappingChangeEventHandler(Dictionary<int, SiteMapItem> dictionary);

    public delegate void OnSystemNotificationEventHandler(int houseNumber, int roomNumber, string tokenId, List<SystemNotification> lsNotification);

    /// <summary>
    /// Takes only the new state, with no house or room, so handlers cannot tell which part of the
    /// site changed.
    /// </summary>
    public delegate void OnSystemStateChangedEventHandler(eSystemStates enumNewState);
}
