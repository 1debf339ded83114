/*
 * Sends get, set, dashboard, virtual-table and alarm requests through _HalService and reshapes the
 * answers for the UI. Get and dashboard answers go through _DataConverterService into RNBL tables,
 * and the first of these becomes a DataTable that is returned and also published through Table and
 * TableName with change notification. Set requests go the other way: each DataTable row is mapped
 * onto a metadata template by HAL name, then either sent through the HAL service or, in edit mode,
 * written as an XML request file into the parser inbox. CurrentHouseNumber and CurrentRoomNumber
 * are shared state read by GetRequestAsync and SetRequestAsync, while the dashboard calls take
 * them as arguments. The queue counters follow the HAL service's QueueStatusEvent.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Threading;
using Base;
using Element.Common.Interfaces;
using Element.Common.Models;
using Element.Net.Interfaces;

namespace Element.Net.Services
{
    public class CommunicationService : ObservableObject, ICommunicationService
    {
        private readonly Dispatcher _Dispatcher;

        private readonly IHalService _HalService;

        private readonly IMetaDataService _MetaDataService;

        private readonly IRnblService _RnblService;

        private readonly IRnblLoggerService _Logger;

        private readonly IFileSystemService _FileSystemService;

        private readonly IConfigurationService _ConfigurationService;

        private readonly IDialogService _DialogService;

        private readonly IDataConverterService _DataConverterService;

        private DataTable _Table;

        public IEnumerable<string> CommandNames => _HalService.CommandNames;

        public event System.EventHandler<DataTable> TableRecievedEvent;

        public DataTable Table
        {
            get { return _Table; }
            set { SetProperty(ref _Table, value); }
        }

        private int _CurrentHouseNumber = 1;

        public int CurrentHouseNumber
        {
            get { return _CurrentHouseNumber; }
            set { SetProperty(ref _CurrentHouseNumber, value); }
        }

        private int _CurrentRoomNumber = 0;

        public int CurrentRoomNumber
        {
            get { return _CurrentRoomNumber; }
            set { SetProperty(ref _CurrentRoomNumber, value); }
        }

        private string _TableName;

        public string TableName
        {
            get { return _TableName; }
            set { SetProperty(ref _TableName, value); }
        }

        private int _NumberRequests;

        public int NumberRequests
        {
            get { return _NumberRequests; }
            set { SetProperty(ref _NumberRequests, value); }
        }

        private int _NumberResponses;

        public int NumberResponses
        {
            get { return _NumberResponses; }
            set { SetProperty(ref _NumberResponses, value); }
        }

        private int _NumberPending;

        public int NumberPending
        {
            get { return _NumberPending; }
            set { SetProperty(ref _NumberPending, value); }
        }

        public CommunicationService(IHalService halService, IMetaDataService metaDataService, IConfigurationService configurationService, IFileSystemService fileSystemService,
            IDialogService dialogService, IDataConverterService dataConverterService,IRnblService rnblService,
            IRnblLoggerService logger)
        {
            // Captures the dispatcher of the thread that constructs the service.
            _Dispatcher = Dispatcher.CurrentDispatcher;
            _HalService = halService;
            _MetaDataService = metaDataService;
            _RnblService = rnblService;
            _Logger = logger;
            _FileSystemService = fileSystemService;
            _ConfigurationService = configurationService;
            _DialogService = dialogService;
            _DataConverterService = dataConverterService;

            // Requests counts both queued and sent ones, so 3 before send and 5 after send give
            // NumberRequests 8 and NumberPending 3.
            _HalService.QueueStatusEvent += (s, e) =>
            {
                NumberPending = e.NumRequestsBeforeSend;
                NumberResponses = e.NumRequestsRecieved;
                NumberRequests = e.NumRequestsAfterSend + e.NumRequestsBeforeSend;
            };
        }
        
        /// <summary>
        /// The placeholder name and a null Table are set before the send so bound views show
        /// loading. The request uses the current house and room numbers. Null is returned when
        /// there is no response table, no converted table or an empty one, and Table then stays
        /// null with TableName still "Loading...".
        /// </summary>
        public async Task<DataTable> GetRequestAsync(string requestID, string name, string tokenID = "")
        {
            TableName = "Loading...";
            Table = null;
            System.Console.WriteLine("Send " + name + " Request");
            GetResponseEventArgs response = await _HalService.SendGetCommandAsync(requestID, name, CurrentHouseNumber,CurrentRoomNumber,tokenID, false);
            HalResponseTable halTable = response?.Table;

            if (halTable == null)
                return null;

            var rnblTable = await _DataConverterService.ConvertHalToRnblTable(halTable, false);
            var tableType = response.Table.Name.ToLower() == "dashboard" ? TableType.Dashboard : TableType.Data;

            // Only the first converted table is used; any others in rnblTable are ignored.
            var key = rnblTable.Keys.FirstOrDefault();

            if (key == null)
                return (null);

            var table = rnblTable[key];

            if (table.Count <= 0)
                return null;

            // Column names come back with dots replaced by "_REMOVE_", which SetRequestAsync turns
            // back into dots.
            var dt = table.ConvertToDataTable();
            dt.TableName = key;
            Table = dt;
            TableName = key;

            return dt;
        }

        /// <summary>
        /// Returns false, after showing the metadata message, when no template can be made for the
        /// table name. Every DataTable row fills its own template, and all of that template's items
        /// are appended to tableTo. A row whose columns match two of four template items adds four
        /// items, two of them holding the row's values and Id.
        /// </summary>
        public async Task<bool> SetRequestAsync(string requestId, DataTable dataTable, string tokenID, bool isEditMode = false)
        {
            string  msg;

            var tableTo = _MetaDataService.CreateTable(dataTable.TableName, out msg, "");

            if (tableTo == null)
            {
                _DialogService.ShowMessage(msg);
                return false;
            }

            // Empties the template so tableTo ends up holding only the items appended per row
            // below.
            tableTo.Clear();

            for (int i = 0; i < dataTable.Rows.Count; i++)
            {
                // Requested again for each row, so each DataTable row contributes its own set of
                // HAL items.
                var tableFrom = _MetaDataService.CreateTable(dataTable.TableName, out msg, "");

                if (tableFrom == null)
                {
                    _DialogService.ShowMessage(msg);
                    return false;
                }

                for (int j = 0; j < dataTable.Columns.Count; j++)
                {

                    // DBNull cells become an empty string here.
                    string value = dataTable.Rows[i][j].ToString();
                    string name = dataTable.Columns[j].ColumnName;
                    // Turns a column such as "a_REMOVE_b" back into "a.b" before the dictionary
                    // lookup.
                    name = name.Replace("_REMOVE_", ".");
                    _MetaDataService.RnblToHalDictionary.TryGetValue(name, out var halName);
                    // Columns with no HAL name, or whose HAL name is not in the template, leave
                    // the template's item unchanged.
                    if (halName == null)
                        continue;

                    var halRow = tableFrom.FirstOrDefault(r => r.Name == halName);
                    if (halRow == null) continue;
                    halRow.Value = value;
                    // Ids are 1-based by row, so the first DataTable row gives Id 1. Items that
                    // match no column keep the template's Id.
                    halRow.Id = i + 1;
                }

                tableTo.AddRange(tableFrom);

            }
            bool isSucceeded;
            // Edit mode sends nothing: the request is serialized to XML, shown for editing and
            // saved as requestId plus ".req" in the parser inbox. Any exception while building or
            // writing it is logged and yields false.
            if (isEditMode)
            {
                try
                {
                    SetRequest r = new SetRequest
                    {
                        RequestID = requestId,
                        CommandName = tableTo.Name,
                        HouseNumber = CurrentHouseNumber,
                        RoomNumber = CurrentRoomNumber,
                        TokenID = tokenID,
                        Table = tableTo
                    };

                    string dstFile = System.IO.Path.Combine(_ConfigurationService.ParserInboxPath, r.RequestID + ".req");

                    string reqXml = r.ToXml().ToString();
                    var dialogXml = _DialogService.ShowEditXmlRequestDialog(reqXml);

                    // An empty string back from the dialog means the unedited XML is written.
                    _FileSystemService.WriteFile(dstFile, (dialogXml!=string.Empty)?dialogXml:reqXml);
                    isSucceeded = true;
                }
                catch (System.Exception ex)
                {
                    _Logger.Error(ex.Message);
                    isSucceeded = false;

                }
            }
            else
            {
                // Here exceptions from the HAL service are not caught, unlike in edit mode.
                var result=await _HalService.SendSetCommandAsync(requestId, CurrentHouseNumber, CurrentRoomNumber, tableTo, tokenID);
                return result.Succeeded;
            }
            return isSucceeded;
        }

        /// <summary>
        /// These three calls pass straight through to the HAL service and leave Table and TableName
        /// untouched.
        /// </summary>
        public async Task<GetResponseEventArgs> SendVirtualTableAsync(string requestID)
        {
            var result = await _HalService.SendVirtualTableAsync(requestID);
            return result;
        }

        public async Task<GetResponseEventArgs> SendVirtualTableRoomsAsync(string requestID, int houseNumber)
        {
            var result = await _HalService.SendVirtualTableRoomsAsync(requestID, houseNumber);
            return result;
        }

        public async Task<GetResponseEventArgs> SendActiveAlarmsAsync(string requestID, int houseNumber, int roomNumber)
        {
            var result = await _HalService.SendActiveAlarmsAsync(requestID, houseNumber, roomNumber);
            return result;
        }

        /// <summary>
        /// Follows the same path as GetRequestAsync but takes house and room as arguments. With no
        /// response table it returns an empty DataTable named "Empty DataTable" instead of null,
        /// yet it still returns null for a missing or empty converted table.
        /// </summary>
        public async Task<DataTable> SendDashboardAsync(string requestId, int houseNumber, int roomNumber = 0, string tokenID = "")
        {
            TableName = "Loading...";
            Table = null;

            _Logger.Debug("Send dashboard Request", "SendDashboardAsync");
            var response = await _HalService.SendDashboardAsync(requestId, houseNumber, roomNumber, tokenID, false);
            if (response?.Table != null)
            {
                var halTable = response.Table;
                var rnblTable = await _DataConverterService.ConvertHalToRnblTable(halTable, false);
                var tableType = response.Table.Name.ToLower() == "dashboard" ? TableType.Dashboard : TableType.Data;

                var key = rnblTable.Keys.FirstOrDefault();

                if (key == null)
                    return (null);

                var table = rnblTable[key];

                if (table.Count <= 0)
                    return null;

                var dt = table.ConvertToDataTable();
                dt.TableName = key;
                Table = dt;
                TableName = key;

                return dt;
            }
            _Logger.Warn("Empty DataTable");
            return new DataTable("Empty DataTable");
        }

        /// <summary>
        /// Uses the flat-dashboard converter, and unlike the other paths every converted table
        /// contributes, with empty ones skipped. Only the loading placeholder is set on Table and
        /// TableName. The result is null with no response table and an empty list when nothing
        /// converts.
        /// </summary>
        public async Task<List<FlatDashBoard>> SendFlatDashboardAsync(string requestId, int houseNumber, int roomNumber = 0, string tokenID = "")
        {
            TableName = "Loading...";
            Table = null;

            _Logger.Debug("Send dashboard Request", "SendFlatDashboardAsync");
            var response = await _HalService.SendDashboardAsync(requestId, houseNumber, roomNumber, tokenID, false);

            HalResponseTable halTable = response?.Table;

            if (halTable == null)
            {
                return null;
            }

            var rnblTable = _DataConverterService.ConvertHalToRnblTableForFlatDashBoard(halTable);

            List<FlatDashBoard> dashboard = new List<FlatDashBoard>();

            foreach (var key in rnblTable.Keys)
            {
                var table = rnblTable[key];
                if (table.Count <= 0)
                    continue;

                List<FlatDashBoard> dt = table.ConvertToFlatDashboard();
                dashboard.AddRange(dt);
            }

            return dashboard;
        }

    }
}
