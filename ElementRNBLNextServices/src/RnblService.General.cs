/*
 * Loads the gateway's virtual device table through the HAL service and registers a Controller for
 * each device group that passes CheckNetVersion. Both public methods follow the same steps. They
 * request the table and retry on a null response, then group rows by Id so each group describes
 * one device. Each group's named fields are parsed into a new Controller, and accepted controllers
 * are added to the shared _ControllerManager.Controllers keyed by Id. The two methods differ only
 * in how many groups they process and which ones they accept. Either result is true when the
 * controller collection is non-empty afterwards, so controllers registered earlier also count.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Interfaces;
using Element.Common.Models;

namespace Element.RNBLNext.Services
{
    public partial class RnblService
    {
        /// <summary>
        /// numberOfHouses is decremented for every group, accepted or not, and the loop stops only
        /// when an accepted group brings it to zero. With 2 and groups A rejected, B accepted, the
        /// count goes 1 then 0 and the scan stops after B. Starting at 0, it goes negative and
        /// every group is processed.
        /// </summary>
        public async Task<bool> TryToLoadVirtualTableAsync(int numberOfHouses)
        {
            var loadTableRetry = _ConfigurationService.TableRequestRetry;
            var getResp = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());

            if (getResp == null)
            {
                // This makes one first attempt plus up to TableRequestRetry further attempts, each
                // with a fresh request id, and stops at the first non-null response.
                for (var retry = loadTableRetry; retry != 0; retry--)
                {
                    getResp = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());
                    if (getResp != null)
                    {
                        break;
                    }
                }
            }

            // A response carrying a socket error is treated the same as no response.
            if (getResp == null || getResp.GwResult == GwResult.SocketError)
            {
                _Logger.Error("failed to load virtual table!");
                return false;
            }

            // Rows sharing an Id belong to one device, and each group yields one Controller.
            var virtualTableResult = getResp.Table.Rows.GroupBy(p => p.Id, (key, t) => new { DeviceGroupIndex = key, Items = t.ToList() });

            foreach (var houseGroup in virtualTableResult)
            {
                numberOfHouses--;
                var controller = new Controller();
                var dmt = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceModelType");
                var smtv = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceModelSubTypeVersion");
                var da = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceAddress");
                var ds = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceStatus");
                var dsn = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceSerialNumber");
                var nor = houseGroup.Items.FirstOrDefault(x => x.Name == "NumberOfRooms");

                // Fields absent from a group keep the Controller's defaults. A present but
                // non-numeric value makes Parse throw, and nothing here catches it, so the
                // exception leaves the method.
                if (dmt != null)
                    controller.DeviceModelType = Int32.Parse(dmt.Value);
                if (smtv != null)
                    controller.DeviceModelSubTypeVersion = Int32.Parse(smtv.Value);
                if (da != null)
                    controller.DeviceAddress = int.Parse(da.Value);
                // The status is parsed as unsigned and then cast, so values above int.MaxValue
                // still load; for example, 4294967295 becomes -1 before the enum cast.
                if (ds != null)
                    controller.DeviceStatus = (DeviceStatus)(int)uint.Parse(ds.Value);
                if (dsn != null)
                    controller.DeviceSerialNumber = int.Parse(dsn.Value);
                if (nor != null)
                    controller.NumberOfRooms = int.Parse(nor.Value);

                if (await CheckNetVersion(controller))
                {
                    _ControllerManager.Controllers.Add(controller.Id, controller);
                    await Task.Delay(1000); // this is an dummy to postpone the loading of the product MDT until controller is plugged in

                    if (numberOfHouses == 0)
                        break;
                }
            }

            return _ControllerManager.Controllers.Count > 0;
        }

        /// <summary>
        /// Only controllers whose DeviceAddress appears in houseNumbersToScan are registered.
        /// Unlike the loader above, this method does not reject a socket-error response.
        /// </summary>
        public async Task<bool> ScanNetworkAsync(ICollection<int> houseNumbersToScan, bool prmIsAllHousesRescan)
        {
            var loadTableRetry = _ConfigurationService.TableRequestRetry;
            var getResp = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());

            if (getResp == null)
            {
                for (var retry = loadTableRetry; retry != 0; retry--)
                {
                    getResp = await _HalService.SendVirtualTableAsync(Guid.NewGuid().ToString());
                    if (getResp != null)
                    {
                        break;
                    }
                }
            }

            if (getResp == null)
            {
                _Logger.Error("failed to load virtual table!");
                return false;
            }

            // This counts list entries with duplicates included, so [3, 3] needs two matches to
            // stop early. An empty list gives 0, and the loop ends after the first group.
            var numberOfHouses = houseNumbersToScan.Count;

            var virtualTableResult = getResp.Table.Rows.GroupBy(p => p.Id, (key, t) => new { DeviceGroupIndex = key, Items = t.ToList() });

            foreach (var houseGroup in virtualTableResult)
            {
                var controller = new Controller();

                var dmt = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceModelType");
                var smtv = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceModelSubTypeVersion");
                var da = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceAddress");
                var ds = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceStatus");
                var dsn = houseGroup.Items.FirstOrDefault(x => x.Name == "DeviceSerialNumber");
                var nor = houseGroup.Items.FirstOrDefault(x => x.Name == "NumberOfRooms");

                if (dmt != null)
                    controller.DeviceModelType = Int32.Parse(dmt.Value);
                if (smtv != null)
                    controller.DeviceModelSubTypeVersion = Int32.Parse(smtv.Value);
                if (da != null)
                    controller.DeviceAddress = int.Parse(da.Value);
                if (ds != null)
                    controller.DeviceStatus = (DeviceStatus)int.Parse(ds.Value);
                if (dsn != null)
                    controller.DeviceSerialNumber = int.Parse(dsn.Value);
                if (nor != null)
                    controller.NumberOfRooms = int.Parse(nor.Value);

                // The version check runs before the address match, so it is awaited even for
                // houses not being scanned.
                if (await CheckNetVersion(controller) && houseNumbersToScan.Any((h) => h == controller.DeviceAddress))
                {
                    numberOfHouses--;
                    _ControllerManager.Controllers.Add(controller.Id, controller);
                    await Task.Delay(1000); // this is an dummy to postpone the loading of the product MDT until controller is plugged in
                }

                // This is checked after every group, accepted or not, and ends the scan once all
                // requested houses have been found.
                if (numberOfHouses == 0)
                    break;
            }

            return _ControllerManager.Controllers.Count > 0;
        }
    }
}
