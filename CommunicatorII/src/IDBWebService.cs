using System.Collections.Generic;
using System.Data;
using System.ServiceModel;
using System.ServiceModel.Web;
using CommunicatorIICommon;
using DalraZo.Contract.AlarmSystem;
using Enums = DalraZo.Contract.AlarmSystem.Enums;

namespace CommunicatorII
{
    /// <summary>
    /// The local REST service that the web app calls (WebFactory hosts DBWebService on http://localhost:{RESTPort}/):
    /// table reads are GETs, writes and deletes are POSTs of JSON, the answers are JSON.
    /// </summary>
    [ServiceContract]
    public interface IDBWebService
    {
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetPageNumber(int pageId);
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        int GetPageNumber();
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        string DataTableToJsonObj(DataTable dt);

        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<OperatorsTable> GetOperators();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<PowerBoard> GetPowerBoard();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<StatusHistoryTable> GetStatusHistory();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<StatusManagersTable> GetStatusManagers();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<DisabledTypesTable> GetDisableAlarmTypes();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<StatusTypesTable> GetStatusTypes();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<ActiveAlarmsTable> GetActiveAlarms();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<HousesTable> GetControllers();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<EventsTable> GetEvents(int PageNumber, int PageLength);
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        List<HistoryTable> GetAlarmHistory(int PageNumber, int PageLength);
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        string GetFarmName();
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        string GetHardwareProfileTable();

        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void DeleteStatusManager(int operatorId);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void AddStatusManager(StatusManagersTable manager);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void AddDisableAlarmType(DisabledTypesTable newType);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void DeleteOperator(int id);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void AddOperator(OperatorsTable oper);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetFarmName(string name);
        [OperationContract(Name = "SetDisabledAlarmsTable"), WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetDisabledAlarmsTable(string strDisabledAlarmsInput, clsAlarmSystemResponse response);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void StartComPortTest(string strDisabledAlarmsInput, clsAlarmSystemResponse response);
        [OperationContract(Name = "SetFarm"), WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetFarmName(string Farm, clsAlarmSystemResponse response);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void UpdateDBWithEmailResult(string strEmailResults, clsAlarmSystemResponse response);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetOperatorsTable(string Operators, clsAlarmSystemResponse response);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetDigitalInputTable(string strDigitalInput, clsAlarmSystemResponse response);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void SetAlarmsSettingsTable(string strAlarmSettings, clsAlarmSystemResponse response);
        [OperationContract, WebInvoke(Method = "POST", RequestFormat = WebMessageFormat.Json, ResponseFormat = WebMessageFormat.Json, BodyStyle = WebMessageBodyStyle.WrappedRequest)]
        void HandleSaveControllers(string ControllersIds, clsAlarmSystemResponse response);

        /// <summary>GetAlarmSystemNotification?RequestedType={n}&amp;strEncryptedParams={encrypted data set}, as the gateway calls it.</summary>
        [OperationContract, WebGet(ResponseFormat = WebMessageFormat.Json)]
        clsAlarmSystemResponse GetAlarmSystemNotification(Enums.eAlarmSystemDataTypes RequestedType, string strEncryptedParams);
        /// <summary>SetAlarmSystemNotification?RequestedType={n}&amp;MyDataSet={encrypted data set}, as the gateway calls it.</summary>
        [OperationContract, WebGet(UriTemplate = "SetAlarmSystemNotification?RequestedType={RequestedType}&MyDataSet={strEncDataSet}", ResponseFormat = WebMessageFormat.Json)]
        clsAlarmSystemResponse SetAlarmSystemNotification(Enums.eAlarmSystemDataTypes RequestedType, string strEncDataSet);
    }
}
