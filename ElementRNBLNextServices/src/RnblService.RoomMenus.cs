/*
 * Builds a controller's room menu tree from metadata selected by the first four characters of its
 * MDT version, wraps it in a new ControllerLayout, and for device model 45 also adds connected
 * rooms read from a virtual rooms table. InitCachedRoomLayout asks the HAL service for one room's
 * secondary cache signature, marks the cacheable tables that changed (plus their setpoint-affected
 * tables) dirty, and reloads each into the room cache. Both methods send one request and then
 * retry up to TableRequestRetry more times while the response is null. InitializeRoomMenus logs
 * any exception and returns false, while InitCachedRoomLayout returns silently when no signature
 * arrives and lets other exceptions propagate.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Interfaces;
using Element.Common.Models;
using Element.Common.Std.Models;

namespace Element.RNBLNext.Services
{
    public partial class RnblService : IRnblService
    {
        /// <summary>
        /// Initialize room' menus 
        /// </summary>
        /// <param name="controller">Controller</param>
        /// <returns>bool Init Status</returns>
        public async Task<bool> InitializeRoomMenus(Controller controller)
        {
            // Any exception below is caught: for example, a version shorter than four characters
            // makes Substring throw, and no matching metadata key leaves currentMenuList null, so
            // the foreach throws.
            try
            {
                // The first metadata key containing the version prefix wins, so with version
                // "1234xyz", any key containing "1234" matches.
                var currentMenuList = this._MetaDataService.ControllersMenuList.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;
                var currentMenuPageElements = this._MetaDataService.ControllersMenuPageElements.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;

                // Counts retries only, so a value of 2 allows up to three requests in total.
                var tableRequestRetry = this._ConfigurationService.TableRequestRetry;

                // The root entry with key 0 is added first so items with ParentId 0 attach to it,
                // and the linking loop below skips it.
                var controllerMenu = new Dictionary<int, MenuItem> { { 0, new MenuItem { ID = 0, MenuName = "MainMenu", MenuParentID = 0 } } };
                foreach (var menuItem in (currentMenuList))
                {
                    // Items missing ParentId or OrderId are left out of the tree; the Tables
                    // string further down applies the same filter.
                    if (!menuItem.Value.ParentId.HasValue || !menuItem.Value.OrderId.HasValue)
                        continue;
                    // When the menu has no page elements, TryGetValue leaves the table null and
                    // lsElement becomes null through the ?. below.
                    currentMenuPageElements.TryGetValue(menuItem.Value.MenuId, out var currentMenuItemTable);


                    Page page = new Page
                    {
                        MenuID = 0,
                        Title = null,
                        SubTitle = null,
                        listCommandID = new List<object>() { menuItem.Value.CommandId },
                        IsCacheAvailability = menuItem.Value.CacheAvailability,
                        IsHistoryTable = menuItem.Value.IsHistoryTable,
                        AffectedMenus = menuItem.Value.AffectedMenus.Split(new[] { ';' }),
                        lsElement = currentMenuItemTable?.LsElement,
                    };



                    // Holds at most one hidden setpoint page, always under the key "NONE".
                    var setpointHidePages = new Dictionary<string, Page>();
                    // Only IDs below 100000 are checked for a child that supplies a setpoint page.
                    if (menuItem.Value.MenuId < 100000)
                    {
                        //check childs
                        var subMenu = currentMenuList.FirstOrDefault(m => m.Value.ParentId == menuItem.Value.MenuId);
                        // When no child exists, FirstOrDefault returns a default pair whose Value
                        // is null. When several exist, only the first is used.
                        if (subMenu.Value != null)
                        {
                            //need load by command id getValue table
                            var currentSubMenuItemTable = currentMenuPageElements.SingleOrDefault(m => m.Key == subMenu.Value.MenuId);
                            if (currentSubMenuItemTable.Value != null)
                            {
                                Page setpointChildPage = new Page
                                {
                                    IsCacheAvailability = subMenu.Value.CacheAvailability,
                                    AffectedMenus = subMenu.Value.AffectedMenus.Split(new[] { ';' }),
                                    IsHistoryTable = subMenu.Value.IsHistoryTable,
                                    MenuID = subMenu.Value.MenuId,
                                    SubTitle = null,
                                    Title = null,
                                    listCommandID = new List<object>() { subMenu.Value.CommandId },
                                    lsElement = currentSubMenuItemTable.Value.LsElement
                                };
                                setpointHidePages.Add("NONE", setpointChildPage);
                            }
                        }
                    }


                    // Add throws on a duplicate MenuId or a MenuId of 0, which collides with the
                    // root; the catch then makes the whole init return false.
                    controllerMenu.Add(
                        menuItem.Value.MenuId,
                        new MenuItem
                        {
                            ID = menuItem.Value.MenuId,
                            MenuName = menuItem.Value.DisplayText,
                            MenuParentID = menuItem.Value.ParentId.Value,
                            SortOrder = menuItem.Value.OrderId.Value,
                            strIconID = menuItem.Value.Icon,
                            URL = menuItem.Value.URL,
                            IsHistoryTable = menuItem.Value.IsHistoryTable,
                            CacheAvailability = menuItem.Value.CacheAvailability,
                            AffectedMenus = menuItem.Value.AffectedMenus.Split(new[] { ';' }),
                            DependentTable = menuItem.Value.DependentTable,
                            DynamicListsTable = new List<object>(),
                            MenuMultiLanguageNames = new List<string>(),
                            m_objPage = page,
                            m_objSetPointPage = setpointHidePages,
                            RowsFilter = menuItem.Value.RowsFilter
                        });
                }

                // Parents are looked up in the finished dictionary, so a child listed before its
                // parent still links. A ParentId with no entry throws KeyNotFoundException, which
                // is caught above.
                foreach (var theMenuItem in controllerMenu.Skip(1))
                {
                    var theMenu = theMenuItem.Value;
                    var theParentMenu = controllerMenu[theMenu.MenuParentID];
                    theMenu.MenuParentName = theParentMenu.MenuName;
                    theParentMenu.SubMenus.Add(theMenu);
                }

                // TheMenu references the live root, while Menu gets a clone of it. Tables joins
                // each command name with ",false" using ';', e.g. "A,false;B,false".
                var controllerCurrentLayout = new ControllerLayout
                {
                    HouseStatus = new HouseStatus
                    {
                        HouseNumber = controller.Id,
                        HouseType = HouseType.Room,
                        ConnectionStatus = ConnectionStatus.Connected
                    },
                    ControllerInfo = new ControllerInfo()
                    {
                        ControllerID = controller.Id,
                        ControllerName = controller.Id.ToString(),
                        ControllerType = (ControllerType)controller.DeviceModelType,
                        strControllerType = Enum.GetName(typeof(ControllerType), controller.DeviceModelType),
                        ControllerMemoryVersion = (controller.ControllerMemoryVersion),
                        ControllerVersionMajor = (controller.ControllerVersionMajor),
                        ControllerVersionMinor = (controller.ControllerVersionMinor),
                        ControllerVersionRevision = (controller.ControllerVersionRevision),
                        ClassName = null,
                        TheMenu = controllerMenu[0]
                    },
                    Menu = controllerMenu[0].Clone(),
                    Tables = string.Join(";", currentMenuList.Values.Where(m => m.ParentId.HasValue && m.OrderId.HasValue && !string.IsNullOrEmpty(m.CommandName)).Select(m => m.CommandName + ",false")),
                };

                // Only model type 45 loads rooms; for other models HouseStatus.Rooms is left as
                // the layout creates it.
                if (controller.DeviceModelType == 45)
                {
                    GetResponseEventArgs result = null;


                    result = await this._HalService.SendVirtualTableRoomsAsync(Guid.NewGuid().ToString(), controller.Id);

                    // Each retry uses a fresh GUID as the request id.
                    while (result == null && tableRequestRetry > 0)
                    {
                        result = await this._HalService.SendVirtualTableRoomsAsync(Guid.NewGuid().ToString(), controller.Id);
                        tableRequestRetry--;
                    }

                    // A NotAvailable result is also treated as a failure, but the layout is still
                    // saved and the method still returns true.
                    if (result == null || result.GwResult == GwResult.NotAvailable)
                    {
                        this._Logger.Error(string.Format("failed to load virtual table rooms! (controller?.DeviceAddress:{0}", controller?.DeviceAddress));
                    }
                    else
                    {
                        // Rows are name/value pairs, so grouping by Id gathers every field of one
                        // device into one group.
                        var rowsByDevice = result.Table.Rows.GroupBy(p => p.Id, (key, t) => new { Key = key, Items = t.ToList() });
                        foreach (var deviceHalItems in rowsByDevice)
                        {
                            var deviceModelTypeItem = deviceHalItems.Items.FirstOrDefault(x => x.Name == "DeviceModelType");
                            if (deviceModelTypeItem == null)
                                continue;
                            // A non-numeric value makes Parse throw, which fails the whole
                            // initialization.
                            var deviceModelType = Int32.Parse(deviceModelTypeItem.Value);

                            // Only devices of model 44 become rooms.
                            if (deviceModelType == 44)
                            {
                                var roomStatus = new RoomStatus
                                {
                                    Alerts = new List<Alarm>()
                                };
                                var deviceAddress = deviceHalItems.Items.FirstOrDefault(x => x.Name == "DeviceAddress");
                                if (deviceAddress != null)
                                    roomStatus.RoomNumber = int.Parse(deviceAddress.Value);

                                var deviceStatus = deviceHalItems.Items.FirstOrDefault(x => x.Name == "DeviceStatus");
                                if (deviceStatus != null)
                                    roomStatus.ConnectionStatus = (DeviceStatus)uint.Parse(deviceStatus.Value);
                                // A device without a DeviceStatus row keeps the default
                                // ConnectionStatus and is added only if that default equals
                                // Connected.
                                if (roomStatus.ConnectionStatus == DeviceStatus.Connected)
                                {
                                    controllerCurrentLayout.HouseStatus.Rooms.Add(roomStatus);
                                }
                            }
                        }
                    }
                }

                // The menu state is saved before the layout is published on the controller.
                controllerCurrentLayout.SaveMenuState();

                // The layout is assigned only on success, so after an exception the controller
                // keeps its previous layout.
                controller.ControllerLayout = controllerCurrentLayout;
                return true;
            }
            catch (Exception ex)
            {
                this._Logger.Error(string.Format("controller?.DeviceAddress :{0}, {1}", controller?.DeviceAddress, ex.ToString()));
                return false;
            }
        }

        /// <summary>
        /// There is no try/catch here, so parse, lookup and HAL exceptions reach the caller.
        /// </summary>
        public async Task InitCachedRoomLayout(Controller controller, int houseNum, int roomNum)
        {
            var currentMenuList = this._MetaDataService.ControllersMenuList.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;
            var currentSetPointAffectedTablesDictionary = this._MetaDataService.ControllersSetPointAffectedTablesDictionary.FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;

            // The cache comes from the controller registered under houseNum, not from the
            // controller argument.
            var cache = _ControllerManager.GetController(houseNum).Cache;

            GetResponseEventArgs response = null;
            response = await _HalService.SendCacheSignatureAsync(Guid.NewGuid().ToString(), houseNum, roomNum, "");
            var tableRequestRetry = this._ConfigurationService.TableRequestRetry;
            while (response == null && tableRequestRetry > 0)
            {
                response = await _HalService.SendCacheSignatureAsync(Guid.NewGuid().ToString(), houseNum, roomNum, "");
                tableRequestRetry--;
            }
            // With no signature after all retries, nothing is marked dirty or reloaded.
            if (response == null) { return; }
            // SingleOrDefault gives null when the row is missing and throws when it appears more
            // than once.
            var CacheSignature_SecondaryCacheSignature = response.Table.Rows.Where(x => x.Name == "CacheSignature_SecondaryCacheSignature").Select(v => v.Value).SingleOrDefault();
            // The changed tables are taken from the stored signature before it is overwritten
            // below.
            var changedTables = cache[houseNum][roomNum].GetTables(CacheSignature_SecondaryCacheSignature);

            // A change in table "7" triggers an alarm check after a 2000 ms delay, before any
            // table is reloaded.
            var changedTable = changedTables.SingleOrDefault(x => x == "7");
            if (changedTable != null)
            {
                await Task.Delay(2000);
                CheckActiveAlarms(houseNum, roomNum);

            }

            // The new signature is stored only after the comparison above, so the next call
            // compares against it.
            cache[houseNum][roomNum].SecondaryCacheSignature = CacheSignature_SecondaryCacheSignature?.Split(new[] { ',' });
            // Command ids map to command names only for cache-available menu items. Ids with no
            // match are dropped, and two cacheable items sharing one command id make
            // SingleOrDefault throw.
            var tablesName = changedTables.Select(cmdId =>
                                currentMenuList.Where(m => m.Value.CacheAvailability && m.Value.CommandId.ToString() == cmdId).Select(x => x.Value.CommandName).SingleOrDefault()
                            ).Where(cacheCmdName => cacheCmdName != null).ToList();


            // Iterating over a copy lets setpoint tables be appended to tablesName without
            // changing the list being enumerated.
            var copyCacheTables = new List<string>(tablesName);
            foreach (string cacheTable in copyCacheTables)
            {
                string setpointTableName;

                // TryGetValue leaves setpointTableName null when the table affects no setpoint
                // table.
                currentSetPointAffectedTablesDictionary.TryGetValue(cacheTable, out setpointTableName);
                if (setpointTableName == null)
                    continue;

                tablesName.Add(setpointTableName);
            }

            // Every table is marked dirty before any fetch, so a table whose reload fails stays
            // dirty.
            tablesName.ForEach(t =>
            {
                cache[houseNum][roomNum].SetDirty(t);
                _Logger.Info("dirty table (from secondary cache signature) " + t);
            });



            foreach (var t in tablesName)
            {
                var result = await _HalService.SendGetCommandAsync(Guid.NewGuid().ToString(), t, houseNum, roomNum, "", true);
                bool? isSuccess = ValidateResponse(result, cache[houseNum][roomNum], t, TableType.RoomMenu, houseNum, roomNum);
                // A null or false validation skips the update, leaving the table dirty.
                if (isSuccess != true)
                    continue;

                // The converted data set and the raw HAL table are stored together in the room
                // cache.
                var dataSet = await _DataConverterService.ConvertHalToRnblDataSet(result.Table, false);
                cache[houseNum][roomNum].UpdateTable(t, dataSet, result.Table);
            }
        }
    }
}
