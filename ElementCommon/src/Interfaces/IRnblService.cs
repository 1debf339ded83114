/*
 * Top-level service contract: reads tables by menu, sends set commands from a DataSet, initializes
 * and scans the farm, and returns the site mapping. Progress and changes reach callers through the
 * seven events rather than return values. GetTableAsync can bypass the cache through
 * isIgnoreCache.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using Base.DataStructures;
using Element.Common.Delegates;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IRnblService
    {
        Task<RnblResponseEventArgs> GetTableAsync(string requestId, string tokenId, int houseNum, int roomNum, int menuId, int languageInx, bool isIgnoreCache = false, bool IsForExportData = false);

        Task<RnblResponseEventArgs> GetDataSetTestAsync(string requestId, int houseNum, int roomNum, string tableName, string tokenId = "");

        ControllerLayout GetControllerLayout(int houseNum);

        Task<bool> SendSetCommandAsync(string requestId, int houseNumber, int roomNumber, DataSet dataSet, int menuId,
            string tokenID = "");

        /// <summary>
        /// Overloads take either the first N houses or an explicit list of house numbers.
        /// </summary>
        Task InitializeFarm(int numberOfHouses);

        Task ScanFarm(int numberOfHouses, bool resScan = false);

        Task InitializeFarm(List<int> houseNumbersToScan);

        /// <summary>
        /// Only the list form of ScanFarm takes prmIsAllHousesRescan, which defaults to true.
        /// </summary>
        Task ScanFarm(List<int> houseNumbersToScan, bool resScan = false, bool prmIsAllHousesRescan = true);

        Task<Dictionary<int, SiteMapItem>> GetSiteMapping();

        event OnSystemStateChangedEventHandler OnSystemStateChanged;

        event OnSiteControllersReadyEventHandler OnSiteControllersReady;

        event OnScanProgressEventHandler OnScanProgress;

        event OnAlarmChangedEventHandler OnAlarmChanged;

        event OnMenuChangeEventHandler OnMenuChange;

        event OnSystemNotificationEventHandler OnSystemNotification;

        event OnSiteMappingChangeEventHandler OnSiteMappingChange;

        void SaveFarmHouses(List<int> houseNumbers);
    }
}
