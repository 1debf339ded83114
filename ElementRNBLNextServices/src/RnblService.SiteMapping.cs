/*
 * Builds a map from device address to site details by requesting a virtual table from the HAL
 * service, grouping its rows by Id and reading each group's named values. Sites of mixed
 * controller type trigger a second, per-site table request, and its connected room units fill that
 * site's RoomNumbers. Both requests are retried while they return null. A full result is stored in
 * the shared _SiteMapDictionary and returned; any failure returns null and leaves that field
 * unchanged. ScanFarm only awaits the internal scan.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Element.Common.Interfaces;
using Element.Common.Models;
using TeldaRo;

namespace Element.RNBLNext.Services
{
    public partial class RnblService : IRnblService
    {
        private async Task<Dictionary<int, SiteMapItem>> LoadSiteMapping()
        {
            try
            {
                _Logger.Debug("ERROR ERR_WARN inside GetSiteMapping, stack: " + cTeldaRo.getStackTrace() + " ", "GetSiteMapping");

                var tableRequestRetry = _ConfigurationService.TableRequestRetry;

                // Post-decrement gives retries after the first call: with TableRequestRetry 3 the
                // loop tests 3, 2, 1 and then 0, so at most 4 calls. Only a null result is
                // retried; a Timeout result ends the load at once.
                var retry = tableRequestRetry;

                var SiteMap = new Dictionary<int, SiteMapItem>();

                var vt = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());

                while (vt == null && retry-- > 0)
                {
                    vt = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());
                }

                if (vt == null || vt.GwResult == GwResult.Timeout)
                {
                    _Logger.Error("failed to load virtual table!");
                    return null;
                }
                // Each row holds one attribute (Name, Value) of the device with that Id, so
                // grouping by Id gathers one device's attributes.
                var vtSiteMap = from p in vt.Table.Rows
                                group p by p.Id
                                into t
                                select new { Id = t.Key, Rows = t.ToList() };

                foreach (var site in vtSiteMap)
                {
                    var siteMapItem = new SiteMapItem { RoomNumbers = new List<int>() };
                    var features = site.Rows.FirstOrDefault(x => x.Name == "DeviceModelType");
                    var siteId = site.Rows.FirstOrDefault(x => x.Name == "DeviceAddress");
                    var deviceStatus = site.Rows.FirstOrDefault(x => x.Name == "DeviceStatus");

                    // A missing attribute keeps its default value. int.Parse throws on a
                    // non-numeric value, which reaches the catch and makes the whole load return
                    // null.
                    if (siteId != null) siteMapItem.HouseNumber = int.Parse(siteId.Value);
                    if (features != null) siteMapItem.HouseType = (ControllerType)(int.Parse(features.Value));
                    if (deviceStatus != null) siteMapItem.deviceStatus = (DeviceStatus)int.Parse(deviceStatus.Value);

                    if (siteMapItem.HouseType == ControllerType.SL_MIXED)
                    {
                        // Reset because the outer request may have used up the shared counter.
                        retry = tableRequestRetry;

                        var vt2 = await _HalService.SendVirtualTableRoomsAsync(Guid.NewGuid().ToString(), siteMapItem.HouseNumber);

                        while (vt2 == null && retry-- > 0)
                        {
                            vt2 = await _HalService.SendVirtualTableRoomsAsync(Guid.NewGuid().ToString(), siteMapItem.HouseNumber);
                        }

                        if (vt2 == null || vt2.GwResult == GwResult.Timeout)
                        {
                            _Logger.Error("failed to load virtual table rooms!");
                            // The site is skipped and never added to the map when its room table
                            // fails.
                            continue;
                        }

                        var vtSiteMapRoom = from p in vt2.Table.Rows
                                            group p by p.Id
                                            into t
                                            select new { Id = t.Key, Rows = t.ToList() };

                        foreach (var room in vtSiteMapRoom)
                        {
                            features = room.Rows.FirstOrDefault(x => x.Name == "DeviceModelType");
                            var roomId = room.Rows.FirstOrDefault(x => x.Name == "DeviceAddress");

                            var colType = ControllerType.Undefined;
                            if (features != null) colType = (ControllerType)int.Parse(features.Value);

                            // Only room units whose status is Connected contribute their address
                            // as a room number.
                            if (colType == ControllerType.SL_ROOM_UNIT)
                            {
                                var roomStat = room.Rows.FirstOrDefault(x => x.Name == "DeviceStatus");
                                if (roomStat != null && (DeviceStatus)uint.Parse(roomStat.Value) == DeviceStatus.Connected)
                                {
                                    if (roomId != null) siteMapItem.RoomNumbers.Add(int.Parse(roomId.Value));
                                }
                            }
                        }
                        // Dictionary.Add throws on a duplicate key. For example, two devices
                        // without DeviceAddress would both be keyed 0, and the whole load would
                        // fall through to the catch.
                        SiteMap.Add(siteMapItem.HouseNumber, siteMapItem);
                    }
                    else
                    {
                        SiteMap.Add(siteMapItem.HouseNumber, siteMapItem);
                    }
                }
                // Assigned only after every site is processed, so a failed load keeps the previous
                // map.
                _SiteMapDictionary = SiteMap;
                return SiteMap;
            }
            catch (Exception exc)
            {
                _Logger.Error(exc.ToString());
                return null;
            }
        }


        public async Task ScanFarm(int numberOfHouses)
        {
            await ScanFarmInternalAsync(numberOfHouses);
        }
    }
}
