using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Element.Common.Delegates;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public interface IHalService
    {
        List<string> CommandNames { get; }
        Dictionary<string, List<string>> ControllersCommandNames { get; }
        event EventHandler<QueueStatus> QueueStatusEvent;

        Task<GetResponseEventArgs> SendVirtualTableAsync(string requestId); 
        Task<GetResponseEventArgs> SendVirtualTableRoomsAsync(string requestId, int houseNumber);
        Task<GetResponseEventArgs> SendActiveAlarmsAsync(string requestId, int houseNumber, int roomNumber);
        Task<GetResponseEventArgs> SendDashboardAsync(string requestId, int houseNumber, int roomNumber, string tokenID = "", bool isCached = false);
        Task<GetResponseEventArgs> SendGetCommandAsync(string requestId, string name, int houseNumber, int roomNumber, string tokenID = "", bool isCached = false);
        Task<GetResponseEventArgs> SendGetCommandAsync(string name, int houseNumber, int roomNumber);

        Task<SetResponseEventArgs> SendSetCommandAsync(string requestId, int houseNumber, int roomNumber, HalTable table, string tokenID = "");

        /// <summary>A set command as text: the table's name, '_', and its rows (HalResponseTable.ToString).</summary>
        Task<SetResponseEventArgs> SendSetCommandAsync(string requestId, string setCommand, int houseNumber, int roomNumber, string tokenID = "");

        /// <summary>Searches the network for the first houses; succeeds when the gateway knows connected devices.</summary>
        Task<GetResponseEventArgs> SendNetSearchAsync(string requestId, int numberOfHouses, bool isInitialization);

        /// <summary>Searches the network for the given houses.</summary>
        Task<GetResponseEventArgs> SendNetSearchAsync(string requestId, List<int> houseNumbers, bool isInitialization);

        /// <summary>Sets the language that the texts of the following answers are in.</summary>
        Task<GetResponseEventArgs> SendLanguageInxCommandAsync(string requestId, int languageInx);

        Task<GetResponseEventArgs> SendNetVersionAsync(int houseNumber, int roomNumber);

        Task<GetResponseEventArgs> SendCacheSignatureAsync(string requestId, int houseNumber, int roomNumber, string tokenId = "");

        void SetInitializationMode(bool isInitialization);
        event OnSystemNotificationEventHandler OnSystemNotification;
    }
}
