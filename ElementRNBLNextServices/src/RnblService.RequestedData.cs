/*
 * Serves menu and dashboard tables for one house and room of a controller, either from that
 * controller's in-memory cache or by fetching a table from the HAL service. The main overload
 * resolves the controller, normalises the room number and picks a menu list by the first four
 * characters of the controller's MDT version. It then takes one of three paths: a cache-enabled
 * path, a dashboard fetch, or a plain menu fetch. Every fetch is retried while the reply is null,
 * checked by ValidateResponse and converted by the data converter service, and most fetches write
 * the result back into controller.Cache. The scan methods only forward their arguments to
 * ScanFarmInternalAsync.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

using Base.DataStructures;
using Element.Common;
using Element.Common.Interfaces;
using Element.Common.Std.Models;
using Element.Common.Models;

namespace Element.RNBLNext.Services
{
    public partial class RnblService : IRnblService
    {

        /// <summary>
        /// Menu ids 0 and 2 both mean the dashboard and map to the command name "DashBoard"; any
        /// other id is looked up in the version's menu list. The method returns null instead of a
        /// response object whenever ValidateResponse returns null.
        /// </summary>
        public async Task<RnblResponseEventArgs> GetRequestedDataAsync(
            string requestId,
            string tokenId,
            int houseNum,
            int roomNum,
            int menuId,
            bool isIgnoreCache,
            bool IsForExportData)
        {

            Controller controller =
                this._ControllerManager.GetController(houseNum);

            // An unknown house gets a response with no data typed as Front, and no exception is
            // thrown.
            if (controller == null)
            {
                this._Logger.Error(
                    string.Format("cannot find controller for house number {0} '.' {1}", houseNum, roomNum));

                return new RnblResponseEventArgs(
                    requestId,
                    null,
                    TableType.Front);
            }
            else
            {
                // A room of -1 is accepted only for a controller with no rooms and becomes room 0;
                // for example, NumberOfRooms 0 with roomNum -1 gives roomNum 0. With rooms
                // present, -1 is rejected with a BackEnd-typed empty response.
                if (controller.NumberOfRooms == 0
                    && roomNum == -1)
                    roomNum = 0;
                else if (roomNum == -1)
                {
                    this._Logger.Error(
                        string.Format("room number for house number {0} 'is' {1}", houseNum, roomNum));

                    return new RnblResponseEventArgs(
                        requestId,
                        null,
                        TableType.BackEnd);
                }
            }


            // remember the last requested menu
            this._LastMenuRequest = menuId;


            // setting the menu list dictionary item based on the controller version
            MenuListDictionary menuListDictionary =
                    this._MetaDataService.ControllersMenuList.FirstOrDefault((kvp) =>
                        kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4))).Value;

            // A missing menu list is tolerated for ids 0 and 2 because the dashboard path never
            // reads it; any other id would index a null dictionary below, so it stops here.
            if (menuListDictionary == null
                && menuId != 0
                && menuId != 2)
            {
                this._Logger.Error(
                    string.Format("cannot find menu list for controller version {0}", controller.ControllerMDTVersion));

                return new RnblResponseEventArgs(
                    requestId,
                    null,
                    TableType.Front);
            }


            // The cache is indexed by house and then room, so both keys must already exist; the
            // indexers below throw KeyNotFoundException otherwise.
            Dictionary<int, Dictionary<int, Cache>> controllerCache =
                controller.Cache;


            // The cache path runs only when configuration allows cache loads and the caller did
            // not ask to bypass the cache.
            if (this._ConfigurationService.CanLoadFromCache && !isIgnoreCache)
            {
                // The room's cache is flagged as synchronised before any lookup, so the flag is
                // set even when this request ends in a failed fetch.
                controllerCache[houseNum][roomNum].IsSynchronized = true;

                var menuCommandName = (menuId == 0 || menuId == 2)
                    ? "DashBoard"
                    : menuListDictionary[menuId].CommandName;

                // In the cache path the dashboard is served from the cache only and is never
                // fetched from HAL here.
                if (menuId == 0
                    || menuId == 2)
                {
                    DataSet dashBoardDs = controllerCache[houseNum][roomNum].Dashboard;

                    if (dashBoardDs != null)
                    {
                        return new RnblResponseEventArgs(
                                requestId,
                                dashBoardDs,
                                TableType.BackEnd,
                                true);
                    }
                    else
                    {
                        // No cached dashboard yields a BackEnd response with no data.
                        return new RnblResponseEventArgs(
                                requestId,
                                null,
                                TableType.BackEnd);
                    }
                }
                else if (controllerCache[houseNum][roomNum].IsUpdated(menuCommandName))
                {
                    // A table that the cache reports as updated for this command is returned
                    // without contacting HAL.
                    return new RnblResponseEventArgs(
                        requestId,
                        controllerCache[houseNum][roomNum][menuCommandName],
                        TableType.Front,
                        true);
                }

                // get data from HAL - first request Attempt
                uint triesToRequestGet = this._ConfigurationService.TableRequestRetry;

                // The first attempt happens regardless of the retry setting.
                GetResponseEventArgs output =
                    await this._HalService.SendGetCommandAsync(
                        requestId,
                        menuCommandName,
                        houseNum,
                        roomNum,
                        tokenId,
                        false);

                // Retries continue only while the reply is null, so there are at most
                // TableRequestRetry + 1 calls; with a setting of 3, up to 4 calls are made, and
                // the loop stops at the first non-null reply.
                while (output == null
                    && triesToRequestGet != 0)
                {
                    output =
                        await this._HalService.SendGetCommandAsync(
                            requestId,
                            menuCommandName,
                            houseNum,
                            roomNum,
                            tokenId,
                            false);

                    // The counter is unsigned, and the loop condition stops it at zero before it
                    // could wrap.
                    --triesToRequestGet;
                }

                // validate get HAL response 
                bool? validateResponse =
                    this.ValidateResponse(
                        output,
                        controllerCache[houseNum][roomNum],
                        menuCommandName,
                        TableType.Front,
                        houseNum,
                        roomNum);

                // A null validation result propagates as a null task result, not as a failed
                // response.
                if (validateResponse == null)
                    return null;

                // The empty-table check comes before the false-validation check, so an empty HAL
                // table returns a converted empty data set marked successful whatever the
                // validation said.
                if (output.IsEmptyTable)
                {
                    DataSet emptyDs =
                        this._DataConverterService.ConvertEmptyTableToRnblDataSet(menuId, menuCommandName);

                    return new RnblResponseEventArgs(
                        output.RequestId,
                        emptyDs,
                        TableType.Front,
                        true);
                }
                else if (!(bool)validateResponse)
                {
                    return new RnblResponseEventArgs(
                        output.RequestId,
                        null,
                        TableType.Front,
                        false);
                }

                // convert hal table to rnbl raw data
                HalResponseTable halTable = output.Table;

                // Only non-empty, validated tables reach conversion, and the export flag from the
                // caller is passed through.
                DataSet rnblDataSet =
                    await this._DataConverterService.ConvertHalToRnblDataSet(halTable, IsForExportData);

                // update cache object
                if (controllerCache[houseNum][roomNum].IsEmptyTable(menuCommandName))
                {
                    // The cache's empty state is tested before UpdateTable runs, so the Inserted
                    // event fires only the first time data arrives for this command; after the
                    // update the table would no longer read as empty.
                    this.RaiseOnMenuChange(new MenuChangeEventArgs()
                    {
                        CommandName = menuCommandName,
                        HouseNumber = houseNum,
                        TableState = TableState.Inserted
                    });
                }

                // Both the converted data set and the raw HAL table are stored for this command.
                controllerCache[houseNum][roomNum].UpdateTable(
                    menuCommandName,
                    rnblDataSet,
                    halTable);

                return new RnblResponseEventArgs(
                    output.RequestId,
                    rnblDataSet,
                    TableType.Front,
                    true);
            }

            // Without the cache, the same menu-id rule picks the command name, and every request
            // goes to HAL.
            string commandName = (menuId == 0 || menuId == 2)
                ? "DashBoard"
                : menuListDictionary[menuId].CommandName;

            // The dashboard uses SendDashboardAsync with the same null-retry pattern as the table
            // fetches.
            if (menuId == 0
                || menuId == 2)
            {
                // get dashboard from HAL - first request Attempt
                uint triesToRequestGet = this._ConfigurationService.TableRequestRetry;

                GetResponseEventArgs output =
                    await this._HalService.SendDashboardAsync(
                        requestId,
                        houseNum,
                        roomNum,
                        tokenId,
                        false);

                while (output == null
                    && triesToRequestGet != 0)
                {
                    output =
                        await this._HalService.SendDashboardAsync(
                            requestId,
                            houseNum,
                            roomNum,
                            tokenId,
                            false);

                    --triesToRequestGet;
                }

                // validate get HAL response 
                bool? validateResponse =
                    this.ValidateResponse(
                        output,
                        controllerCache[houseNum][roomNum],
                        commandName,
                        TableType.Front,
                        houseNum,
                        roomNum);

                // As above, a null validation result ends the method with null.
                if (validateResponse == null)
                    return null;

                // A failed dashboard validation is reported as BackEnd, matching the other
                // dashboard responses.
                if (!(bool)validateResponse)
                {
                    return new RnblResponseEventArgs(
                        output.RequestId,
                        null,
                        TableType.BackEnd,
                        false);
                }

                // convert hal table to rnbl raw data
                HalResponseTable halTable = output.Table;

                // Dashboard conversion always passes false for the export flag, whatever the
                // caller requested.
                DataSet dashBoardDs =
                    await this._DataConverterService.ConvertHalToRnblDataSet(halTable, false);

                // The converted dashboard replaces the cached one even when it is null.
                controllerCache[houseNum][roomNum].Dashboard = dashBoardDs;

                if (dashBoardDs != null)
                {
                    return new RnblResponseEventArgs(
                            requestId,
                            dashBoardDs,
                            TableType.BackEnd,
                            true);
                }
                else
                {
                    return new RnblResponseEventArgs(
                            requestId,
                            null,
                            TableType.BackEnd,
                            false);
                }
            }

            // get data from HAL - first request Attempt
            uint getTries = this._ConfigurationService.TableRequestRetry;

            // In the non-cache menu path the cache is not flagged as synchronised and no
            // menu-change event is raised, but the result is still written to the cache below.
            GetResponseEventArgs getOutput =
                await this._HalService.SendGetCommandAsync(
                    requestId,
                    commandName,
                    houseNum,
                    roomNum,
                    tokenId,
                    false);

            while (getOutput == null
                && getTries != 0)
            {
                getOutput =
                    await this._HalService.SendGetCommandAsync(
                        requestId,
                        commandName,
                        houseNum,
                        roomNum,
                        tokenId,
                        false);

                --getTries;
            }

            // validate get HAL response 
            bool? getValidation =
                this.ValidateResponse(
                    getOutput,
                    controllerCache[houseNum][roomNum],
                    commandName,
                    TableType.BackEnd,
                    controller.Id,
                    roomNum);

            // The validation call above receives controller.Id as the house number and
            // TableType.BackEnd, unlike the cache path.
            if (getValidation == null)
                return null;

            if (!(bool)getValidation)
            {
                return new RnblResponseEventArgs(
                    getOutput.RequestId,
                    null,
                    TableType.Front,
                    false);
            }

            // convert hal table to rnbl raw data
            HalResponseTable getHalTable = getOutput.Table;

            // The caller's export flag controls this conversion.
            DataSet getDataSet =
                await this._DataConverterService.ConvertHalToRnblDataSet(getHalTable, IsForExportData);

            // The stored entry is overwritten without checking whether it was empty.
            controllerCache[houseNum][roomNum].UpdateTable(
                commandName,
                getDataSet,
                getHalTable);

            return new RnblResponseEventArgs(
                getOutput.RequestId,
                getDataSet,
                TableType.Front,
                true);
        }

        /// <summary>
        /// Gets the Dashboard or current menu request task.
        /// </summary>
        /// <param name="requestId"></param>
        /// <param name="houseNum"></param>
        /// <param name="roomNum"></param>
        /// <param name="tableName"></param>
        /// <param name="tokenId"></param>
        /// <returns></returns>
        public async Task<RnblResponseEventArgs> GetRequestedDataAsync(
            string requestId,
            int houseNum,
            int roomNum,
            string tableName,
            string tokenId)
        {
            // This overload takes the table name directly and makes a single attempt with no
            // retry, validation or cache use.
            GetResponseEventArgs responseEventArgs =
                await this._HalService.SendGetCommandAsync(
                    requestId,
                    tableName,
                    houseNum,
                    roomNum,
                    tokenId,
                    false);

            // A missing HAL reply yields null.
            if (responseEventArgs == null)
                return null;

            HalResponseTable halTable = responseEventArgs.Table;

            // The table name is lower-cased before comparison, so any casing of "dashboard" is
            // typed as BackEnd; Table and its Name must be non-null here.
            TableType tblType =
                responseEventArgs.Table.Name.ToLower() == "dashboard"
                ? TableType.BackEnd
                : TableType.Front;

            // Export formatting is never requested in this overload.
            DataSet rnblDs =
                await this._DataConverterService
                    .ConvertHalToRnblDataSet(halTable, false);

            return new RnblResponseEventArgs(
                responseEventArgs.RequestId,
                rnblDs,
                tblType,
                true);
        }

        /// <summary>
        /// Scans the farm for all houses
        /// </summary>
        /// <param name="numberOfHouses">number of houses in farm</param>
        /// <param name="resScan">flag indicates if it's a rescan procedure</param>
        public async Task ScanFarmAsync(
            int numberOfHouses,
            bool resScan)
        {
            // No explicit house list is given, so the house count drives the scan, and the last
            // argument is always true.
            await this.ScanFarmInternalAsync(numberOfHouses, null, resScan, true);
        }


        /// <summary>
        /// Scans specific list of houses
        /// </summary>
        /// <param name="houseNumbersToScan">the list of houses to scan</param>
        public async Task ScanFarmAsync(
            List<int> houseNumbersToScan)
        {
            // A count of -1 goes with an explicit house list, and the scan is never treated as a
            // rescan.
            await this.ScanFarmInternalAsync(-1, houseNumbersToScan, false, true);
        }


        /// <summary>
        /// Forwards both of the caller's rescan flags together with the explicit list, again with a
        /// house count of -1.
        /// </summary>
        public async Task ReScanFarmAsync(
            List<int> houseNumbersToScan,
            bool resScan,
            bool prmIsAllHousesRescan)
        {
            await this.ScanFarmInternalAsync(-1, houseNumbersToScan, resScan, prmIsAllHousesRescan);
        }
    }
}
