/*
 * Scans the gateway for the requested house numbers and registers each matching device as a
 * Controller with its version data and menu/page layout. ScanControllers loads the virtual table
 * and builds one Controller per device id, then calls CheckNetVersion and SetControllerLayout in
 * that order. The order matters: CheckNetVersion sets ControllerMDTVersion, which
 * SetControllerLayout slices and uses as its dictionary key. All three methods talk to the gateway
 * through _HalService, log failures and report them as false. Results land in the shared
 * _ControllerManager.Controllers map keyed by controller id.
 */
using Element.Common;
using Element.Common.Interfaces;
using Element.Common.Logging;
using Element.Common.Models;
using Element.Common.Std;
using Element.Common.Std.Extensions;
using Element.Common.Std.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using MenuListDictionary = System.Collections.Generic.Dictionary<string, Element.Common.Models.MenuListDictionary>; // [MDT Version, [Menu Enum, Menu Command]
using MenuPageElementDictionary = System.Collections.Generic.Dictionary<string, Element.Common.Std.Models.MenuPageElementDictionary>;

namespace Element.RNBLNext.Services
{
    public class RnblService : IRnblService
    {
        /// <summary>
        /// Returns true only if at least one requested address got both its net version and its
        /// layout and was registered. Controllers that fail either step are still registered, but
        /// flagged RoomsLoadedVersionNotSupported, and do not set found. An empty
        /// houseNumbersToScan still costs a virtual-table request before returning false.
        /// </summary>
        public async Task<Boolean> ScanControllers(ICollection<Int32> houseNumbersToScan)
        {
            var found = false;

            // One initial request plus up to TableRequestRetry retries, each with a fresh GUID.
            // With a setting of 3 that is at most 4 requests, stopping at the first non-null
            // result.
            var vtRetry = _ConfigurationService.TableRequestRetry;
            var vtResult = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());
            if (vtResult == null)
            {
                for (var retry = vtRetry; retry != 0; retry--)
                {
                    vtResult = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());
                    if (vtResult != null) break;
                }
            }

            // A null result, or one the gateway rejected as InvalidParameter, is checked before
            // Succeeded and Table, which would otherwise be read on a null result.
            if (vtResult == null || vtResult.GwResult == GwResult.InvalidParameter)
            {
                _Logger.Error("failed to load virtual table!");
                return false;
            }

            if (!vtResult.Succeeded || vtResult.Table == null)
            {
                _Logger.Error("failed to load virtual table (2) !");
                return false;
            }

            // Rows are flat name/value pairs; grouping by Id gives one group per device, and each
            // group's Items holds that device's fields.
            var table = vtResult.Table.Rows.GroupBy(
                p => p.Id,
                (key, t) => new { Id = key, Items = t.ToList() });

            foreach (var tuple in table)
            {
                // houseNumbersToScan is never modified here, so this only ends the loop when the
                // collection was empty from the start.
                if (houseNumbersToScan.Count == 0) break;

                var controller = new Controller();
                var deviceModelType = tuple.Items.FirstOrDefault(x => x.Name == "DeviceModelType");
                var deviceAddress = tuple.Items.FirstOrDefault(x => x.Name == "DeviceAddress");

                // A missing field keeps the Controller's default value. int.Parse throws on a
                // malformed value, and nothing in this method catches it, so the exception leaves
                // the scan.
                if (deviceModelType != null) controller.DeviceModelType = int.Parse(deviceModelType.Value);

                var deviceModelSubTypeVersion = tuple.Items.FirstOrDefault(x => x.Name == "DeviceModelSubTypeVersion");
                if (deviceModelSubTypeVersion != null)
                    controller.DeviceModelSubTypeVersion = int.Parse(deviceModelSubTypeVersion.Value);

                var deviceStatus = tuple.Items.FirstOrDefault(x => x.Name == "DeviceStatus");
                // The status is parsed as an unsigned number and cast straight to the DeviceStatus
                // enum.
                if (deviceStatus != null) controller.DeviceStatus = (DeviceStatus)(UInt32)UInt32.Parse(deviceStatus.Value);

                if (deviceAddress != null) controller.DeviceAddress = int.Parse(deviceAddress.Value);

                var deviceSerialNumber = tuple.Items.FirstOrDefault(x => x.Name == "DeviceSerialNumber");
                if (deviceSerialNumber != null) controller.DeviceSerialNumber = int.Parse(deviceSerialNumber.Value);

                var numberOfRooms = tuple.Items.FirstOrDefault(x => x.Name == "NumberOfRooms");
                if (numberOfRooms != null) controller.NumberOfRooms = int.Parse(numberOfRooms.Value);

                // Every device is parsed first, but only devices whose address was requested go on
                // to the gateway queries below.
                if (!houseNumbersToScan.Contains(controller.DeviceAddress)) continue;

                // CheckNetVersion must succeed first, because SetControllerLayout depends on the
                // ControllerMDTVersion it sets.
                var resultNetVerLoad = await CheckNetVersion(controller);
                if (!resultNetVerLoad)
                {
                    controller.DeviceStatus = DeviceStatus.RoomsLoadedVersionNotSupported;
                    _ControllerManager.Controllers.Add(controller.Id, controller);
                    continue; // failed to get NetVersion of controller!
                }

                var resultControllerLayout = await SetControllerLayout(controller);
                if (!resultControllerLayout)
                {
                    controller.DeviceStatus = DeviceStatus.RoomsLoadedVersionNotSupported;
                    _ControllerManager.Controllers.Add(controller.Id, controller);
                    continue; // failed to set ControllerLayout
                }

                // Waits one second after a successful layout, before registering this controller
                // and moving to the next group.
                await Task.Delay(1000);

                // FirstOrDefault returns 0 when nothing matches. Since Contains already passed,
                // result is 0 only for a device at address 0, and such a controller is laid out
                // but neither registered nor counted as found.
                var result = houseNumbersToScan.FirstOrDefault(x => x == controller.DeviceAddress);

                if (result != 0)
                {
                    _ControllerManager.Controllers.Add(controller.Id, controller);
                    found = true;
                }
            }

            return found;
        }
        /// <summary>
        /// Reads ComVersion and SoftVersion from the net-version table and fills in the
        /// controller's version fields. It returns false on a gateway failure, an unparsable
        /// SoftVersion or any exception, and ScanControllers turns that false into the
        /// RoomsLoadedVersionNotSupported status.
        /// </summary>
        public async Task<Boolean> CheckNetVersion(Controller controller)
        {
            try
            {
                // Same retry scheme as the virtual-table request, keyed by the controller's id
                // instead of a GUID.
                var nwVersionRetry = _ConfigurationService.TableRequestRetry;
                var nwVersionResult = await _HalService.SendNetVersionAsync(controller.Id);
                if (nwVersionResult == null)
                {
                    for (var retry = nwVersionRetry; retry != 0; retry--)
                    {
                        nwVersionResult = await _HalService.SendNetVersionAsync(controller.Id);
                        if (nwVersionResult != null) break;
                    }
                }

                if (nwVersionResult == null || nwVersionResult.GwResult == GwResult.InvalidParameter)
                { 
                    _Logger.Error("failed to load NetVersion");
                    return false;
                }

                var comVersion = nwVersionResult.Table.Rows.FirstOrDefault(x => x.Name == "ComVersion");
                // If ComVersion is missing or not a number, controller.ComVersion is left
                // unchanged and TryParse sets comVersionIntValue to 0, so the version string below
                // ends in "_V0".
                if (int.TryParse(comVersion?.Value, out Int32 comVersionIntValue))
                    controller.ComVersion = comVersionIntValue;

                // Builds the key used for the layout tables. Model 31 with ComVersion 5 gives
                // "_T31_V5"; model 45 with ComVersion 7 uses 44 and gives "_T44_V7".
                if (controller.DeviceModelType == 45)
                {
                    controller.ControllerMDTVersion = "_T" + 44 + "_V" + comVersionIntValue;
                }
                else
                {
                    controller.ControllerMDTVersion = "_T" + controller.DeviceModelType + "_V" + comVersionIntValue;
                }

                // Unlike ComVersion, SoftVersion is required: a missing or unparsable value fails
                // the whole check.
                var softVersion = nwVersionResult.Table.Rows.FirstOrDefault(x => x.Name == "SoftVersion");
                if (!int.TryParse(softVersion?.Value, out Int32 intValue))
                {
                    _Logger.Error("failed to parse softVersion");
                    return false;
                }

                // BitConverter uses the machine's byte order. On a little-endian machine
                // 0x04030201 yields memory version 1, minor 2, major 3 and revision 4.
                var intBytes = BitConverter.GetBytes(intValue);
                controller.ControllerMemoryVersion = (Int32)intBytes[0];
                controller.ControllerVersionMinor = (Int32)intBytes[1];
                controller.ControllerVersionMajor = (Int32)intBytes[2];
                controller.ControllerVersionRevision = (Int32)intBytes[3];

                return true;
            }
            catch (Exception ex)
            {
                // Any exception, such as a result whose Table is null, is logged with the device
                // address and turned into false.
                _Logger.Error($"controller?.DeviceAddress :{controller?.DeviceAddress}, {ex.ToString()}");
                return false;
            }
        }
        /// <summary>
        /// Chooses the command and layout tables by model type, keeps the entries that match the
        /// controller's MDT type prefix, and reads each menu's current data from the gateway. It
        /// then builds pages and their dependency links. ControllerLayout is assigned only when at
        /// least one menu and one page were produced.
        /// </summary>
        public async Task<Boolean> SetControllerLayout(Controller controller)
        {
            var _menuListDictionary = new MenuListDictionary();
            var _menuPageElementDictionary = new MenuPageElementDictionary();

            // Each group of model numbers shares one command table and one layout table. Any other
            // model logs an error and returns false before the gateway is queried.
            switch (controller.DeviceModelType)
            {
                case 31:
                case 32:
                case 33:
                case 34:
                case 35:
                case 36:
                    _menuListDictionary = RANGE31Commands.MenuListDictionary;
                    _menuPageElementDictionary = RANGE31Layouts.MenuPageElementDictionary;
                    break;
                case 37:
                case 38:
                    _menuListDictionary = RANGE37Commands.MenuListDictionary;
                    _menuPageElementDictionary = RANGE37Layouts.MenuPageElementDictionary;
                    break;
                case 41:
                case 42:
                case 43:
                case 45://touch43 Plus
                case 46:
                case 59:// touch 46 plus
                    _menuListDictionary = RANGE41Commands.MenuListDictionary;
                    _menuPageElementDictionary = RANGE41Layouts.MenuPageElementDictionary;
                    break;

                default:
                    _Logger.Error($"failed to load layout for device,'{controller?.DeviceModelType}'");
                    return false;
            }


            // Substring(0, 4) of "_T31_V5" is "_T31", so entries for every ComVersion of that type
            // are merged into one map. ToDictionary throws ArgumentException if two matching
            // versions contain the same menu key.
            var k = _menuListDictionary.Where(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).SelectMany(kvp => kvp.Value).ToDictionary(p => p.Key, p => p.Value);
            var l = _menuPageElementDictionary.Where(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).SelectMany(kvp => kvp.Value).ToDictionary(p => p.Key, p => p.Value);

            // Wraps the merged maps in single-entry dictionaries keyed by the full MDT version,
            // which the lookups below read.
            _menuListDictionary = new MenuListDictionary
            {
                {controller.ControllerMDTVersion, k }
            };

            _menuPageElementDictionary = new MenuPageElementDictionary
            {
                {controller.ControllerMDTVersion, l }
            };


            if (!_menuListDictionary.ContainsKey(key: controller.ControllerMDTVersion))
            {
                _Logger.Error("menuListDictionary has no key: " + controller.ControllerMDTVersion);
                return false;
            }

            if (!_menuPageElementDictionary.ContainsKey(key: controller.ControllerMDTVersion))
            {
                _Logger.Error("menuPageElementDictionary has no key: " + controller.ControllerMDTVersion);
                return false;
            }

           var mdtMenuListDictionary = _menuListDictionary[key: controller.ControllerMDTVersion];

            var mdtMenuPageElementTableDictionary = _menuPageElementDictionary[key: controller.ControllerMDTVersion];

            var controllerLayout = new ControllerLayout
            {
                DeviceAddress = controller.DeviceAddress,
                DeviceSerialNumber = controller.DeviceSerialNumber,
                DeviceModelType = controller.DeviceModelType,
                ControllerMDTVersion = controller.ControllerMDTVersion,
                ComVersion = controller.ComVersion
            };

            // Set Menus
            foreach (KeyValuePair<Int32, MenuListItem> kvp in mdtMenuListDictionary)
            {
                // The INITTBL entry is never sent to the gateway and gets no menu item.
                if (kvp.Key == MenuIds.INITTBL) continue;

                var listItem = kvp.Value;
                MenuItem menuDataItem = null;
                // Each remaining menu command is read from the gateway. Whatever the outcome,
                // including a null menuDataItem, it is passed to AddMenu and the return value is
                // appended to controller.Menu.
                var halResult = await _HalService.SendDataAsync(null, kvp.Value.CommandName,
                    kvp.Value.ReportType, kvp.Value.ReportAttribute, kvp.Value.ReportSubId);

                if (halResult == null || !halResult.Succeeded || halResult.Table == null)
                {
                    // halResult may be null here, so the null-conditional yields an empty message
                    // in that case.
                    _Debugger.Error($"{halResult?.GwResult.ToString()}");
                    menuDataItem = null;
                }
                else
                {
                    GetResponseEventArgs halResultSet = null;
                    // Looks for a companion write command named CommandName plus "Set", for
                    // example "FanSpeed" and "FanSpeedSet". If one exists, SetDataAsync is called
                    // with the same report type, attribute and sub-id.
                    var k2 = mdtMenuListDictionary.Where(x => x.Value.CommandName == listItem.CommandName + "Set").Select(x => x);

                    if (k2.Any())
                    {
                        halResultSet = await _HalService.SetDataAsync(null, kvp.Value.CommandName + "Set", kvp.Value.ReportType,
                            kvp.Value.ReportAttribute, kvp.Value.ReportSubId);
                    }

                    menuDataItem = new MenuItem
                    {
                        DeviceAddress = controller.DeviceAddress,
                        SerialNumber = controller.DeviceSerialNumber,
                        MenuId = kvp.Value.MenuId, // eg, 1
                        MenuName = kvp.Value.MenuName, // eg, 'Cooling', 'Air flow speed'
                        CommandName = kvp.Value.CommandName, // eg, 'FanSpeed' : 'FanSpeedSet' 
                    };

                    if (halResult.Table != null && halResult.Table.Rows.Count > 0)
                    {
                        menuDataItem.DataItem = halResult.Table.Rows;
                        // Write-support rows come from the "Set" response when it returned rows;
                        // otherwise the read rows are reused.
                        if (halResultSet?.Table != null && halResultSet.Table.Rows.Count > 0)
                        {
                            menuDataItem.DataItemWriteSupport = halResultSet?.Table.Rows;
                        }
                        else
                        {
                            menuDataItem.DataItemWriteSupport = halResult?.Table.Rows;
                        }
                    }
                    else
                    {
                        // A successful response with no rows is treated like a failed read.
                        menuDataItem = null;
                    }
                }

                controller.Menu.Add(controllerLayout.AddMenu(menuDataItem));

            }

            // controller.Menu may already hold entries from the loop above even when this method
            // later returns false.
            if (controller.Menu.Count <= 0)
            {
                _Logger.Error($"failed to load layout for controller {controller.DeviceAddress}");
                return false;
            }

            // Set Pages
            foreach (var menuListItem in mdtMenuListDictionary)
            {
                // Each page element table whose MenuId matches the current menu becomes a Page
                // linked to that menu's item and list entry.
                foreach (KeyValuePair<Int32, MenuPageElementTable> kvp in mdtMenuPageElementTableDictionary.Where(x => x.Value.MenuId == menuListItem.Value.MenuId))
                {
                    var page = new Page
                    {
                        Menu = controller.Menu.SingleOrDefault(x => x.MenuId == menuListItem.Value.MenuId),
                        MenuList = menuListItem.Value,
                        PageId = kvp.Value.PageId,
                        PageName = kvp.Value.PageName,
                        ParentPageId = kvp.Value.ParentPageName,
                        Elements = kvp.Value,
                        RawMenuData = kvp.Value.Data,
                    };

                    // Only the first Page seen for a PageId is stored. Later ones are not added,
                    // but their dependency data is still registered on the stored page.
                    if (!controllerLayout.Pages.TryGetValue(kvp.Value.PageId, out var saved))
                    {
                        controllerLayout.Pages.Add(kvp.Value.PageId, page);
                        saved = page;
                    }
                    {
                        // Entries with a DependentMenuId make their page data depend on another
                        // menu. The dictionary indexer throws KeyNotFoundException if that id is
                        // not in the merged menu list.
                        foreach (var followingData in page.RawMenuData)
                        {
                            if (followingData.Value.DependentMenuId == null)
                                continue;
                            MenuListItem firstMenuListItem = mdtMenuListDictionary[followingData.Value.DependentMenuId];
                            if (firstMenuListItem == null)
                                continue;
                            // The triggering menu is found in the layout by the name of the
                            // dependent menu-list entry. Entries whose menu was never added are
                            // skipped.
                            MenuItem menu = controllerLayout.GetMenu(firstMenuListItem.MenuName);
                            if (menu == null)
                                continue;

                            // Links the data to the triggering menu and the state it must be in,
                            // taken from DependentMenuState.
                            saved.RegisterFollowingData(followingData: followingData.Value, triggeringMenu: menu,
                                triggeringState: followingData.Value.DependentMenuState);
                        }
                    }
                }
            }

            // With no pages the method fails and controller.ControllerLayout is left unassigned.
            if (controllerLayout.Pages.Count <= 0)
            {
                _Logger.Error($"failed to load Pages for controller {controller.DeviceAddress}");
                return false;
            }

            controller.ControllerLayout = controllerLayout;

            return true;
        }
    }
}
