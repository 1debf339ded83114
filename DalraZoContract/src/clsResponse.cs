/*
 * Defines the request and reply objects for command data, saving, alarm-system reads and writes,
 * site controller summaries and per-user measurement units. Most types only carry values, and the
 * logic sits in three places. clsResponseSaveData derives IsSucceed from the save result.
 * clsSiteControllersInfoResponse.Update merges one house's fresh row and connection status into a
 * cached snapshot and reports whether anything differed. clsMngIns_UnitConverterSettings fills its
 * eight units from enums, a clsUnits or a DataRow; outside the TouchController runtime mode it
 * then forces weight, capacity and volume to match the length unit.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Velvono.Interfaces.Models;
using DalraZo.Contract.AlarmSystem.Enums;
using DalraZo.Contract.Enums;

namespace DalraZo.Contract
{
    /// <summary>
    /// Reply holding the DataSet for one menu of one house, tagged with the request ID it answers.
    /// </summary>
    public class clsResponseCommandData
    {
        public int HouseNumber { set; get; }

        public int MenuID { set; get; }

        public DataSet dsData { set; get; }

        public string RequestID { set; get; }

        public bool IsSetPointCommand { set; get; }

        public clsPagingInfo PagingInfo { set; get; }

        /// <summary>
        /// IsSetPointCommand and PagingInfo are not set here; they stay false and null until the
        /// caller assigns them.
        /// </summary>
        public clsResponseCommandData(int prmHouseNumber, int prmMenuID, string prmRequestID, DataSet prmdsData)
        {
            HouseNumber = prmHouseNumber;
            MenuID = prmMenuID;
            RequestID = prmRequestID;
            dsData = prmdsData;
        }
    }

    /// <summary>
    /// Reply stating whether the checked email address belongs to a native app user.
    /// </summary>
    public class clsResponseIsNativeAppUser
    {
        public string CheckedEmailAddress { get; set; }
        public bool IsNativeAppUser { get; set; }
        public clsResponseIsNativeAppUser() { }
    }

    public class clsResponseSaveData
    {
        public bool IsSucceed { set; get; }

        public int HouseNumber { set; get; }

        public int MenuID { set; get; }

        public eSaveCommndDataResult SaveResult { set; get; }

        public string RequestID { set; get; }

        public int RNBLResult { set; get; }

        /// <summary>
        /// Sets only IsSucceed; every other property keeps its default.
        /// </summary>
        public clsResponseSaveData(bool prmIsSucceed)
        {
            IsSucceed = prmIsSucceed;
        }

        public clsResponseSaveData()
        {

        }

        public clsResponseSaveData(int prmHouseNumber, int prmMenuID, string prmRequestID, eSaveCommndDataResult prmSaveResult, int prmRNBLResult)
        {
            HouseNumber = prmHouseNumber;
            MenuID = prmMenuID;
            RequestID = prmRequestID;
            SaveResult = prmSaveResult;
            RNBLResult = prmRNBLResult;

            // Success means a save result above zero. A result whose numeric value is 0 or less
            // gives false, and 1 or more gives true.
            if (prmSaveResult > 0)
            {
                IsSucceed = true;
            }
            else
            {
                IsSucceed = false;
            }
        }
    }

    /// <summary>
    /// Parameters for saving edited grid values of one command. DicGridDataChanges is keyed by
    /// string, and each entry gives a row number, field name and new value. IsSendToAll travels
    /// with LstHouseNumbers, a list of house numbers.
    /// </summary>
    public class clsSaveCommandDataParams
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public int CommandID { set; get; }

        public Dictionary<string, clsSaveCommandDataGridChange> DicGridDataChanges { set; get; }

        public bool IsSetPointCommand { set; get; }

        public string UserToken { get; set; }

        public int ClientLanguageIndex { get; set; }

        public string LanguageName { get; set; }

        public bool IsSendToAll { get; set; }

        public List<int> LstHouseNumbers { get; set; }

        public clsMngIns_UnitConverterSettings UserUnitSettings { get; set; }
    }

    /// <summary>
    /// Request for reading alarm-system data of one type, with named string parameters. There is no
    /// parameterless constructor, so both values come from the caller.
    /// </summary>
    public class clsCommunicator_GetDataParams
    {
        public eAlarmSystemDataTypes prmAlarmSystemDataType { get; set; }

        public Dictionary<string, string> prmDicParams { get; set; }

        public clsCommunicator_GetDataParams(eAlarmSystemDataTypes PrmAlarmSystemDataType, Dictionary<string, string> PrmDicParams)
        {
            prmAlarmSystemDataType = PrmAlarmSystemDataType;
            prmDicParams = PrmDicParams;
        }
    }

    /// <summary>
    /// Same shape as the read request, but it carries a DataSet of values to write.
    /// </summary>
    public class clsCommunicator_SetDataParams
    {

        public eAlarmSystemDataTypes prmAlarmSystemDataType { get; set; }

        public DataSet prmDsData { get; set; }

        public clsCommunicator_SetDataParams(eAlarmSystemDataTypes PrmAlarmSystemDataType, DataSet PrmDsData)
        {
            prmAlarmSystemDataType = PrmAlarmSystemDataType;

            prmDsData = PrmDsData;
        }

    }

    /// <summary>
    /// Per-house outcome of a send-to-all operation, with an error text alongside the result code.
    /// </summary>
    public class clsSendToAllStatusReponse
    {
        public int HouseNumber { set; get; }

        public eRNBLResult RNBLResult { set; get; }

        public string ErrorMessage { set; get; }
    }

    /// <summary>
    /// Time offset between server and gateway and the measured network latency, both in
    /// milliseconds.
    /// </summary>
    public class clsServerGatewayTimeGapData
    {
        public double ServerGatewayTimeGapInMs { get; set; }
        public double ServerGatewayNetworkLatencyInMs { get; set; }
    }

    /// <summary>
    /// Cached summary of a site's controllers. It holds a DataSet whose tables are named by the
    /// constants below and a connection status per house number. Update folds a single-house
    /// refresh into it.
    /// </summary>
    public class clsSiteControllersInfoResponse
    { 
        public static string C_HousesTableName = "Houses";
        public static string C_GlobalTableName = "Global";
        public static string C_UnitTypesTableName = "UnitTypes";
        public static string C_AlarmsTableName = "Alarms";

        public DataSet dsData { get; set; }

        public Dictionary<int, clsHouseStatus> DicHousesStatus { get; set; }

        public bool IsDataChanged { get; set; }

        public bool IsAlarmsDataChanged { get; set; }

        public bool IsFirstDataLoad { get; set; }

        public DateTime LastUpdateDT { get; set; }

        /// <summary>
        /// Returns true when the incoming data differs from the stored data in any house column or
        /// in the house's connection status. The IsDataChanged property and LastUpdateDT are not
        /// touched here.
        /// </summary>
        public bool Update(clsSiteControllersInfoResponse prmSiteControllersInfoResponse)
        {
            bool isDataChanged = false;

            // The row merge runs only when both sides have a Houses table; otherwise the method
            // goes straight to the status part.
            if (
                prmSiteControllersInfoResponse != null 
                && prmSiteControllersInfoResponse.dsData != null
                && prmSiteControllersInfoResponse.dsData.Tables.Contains(C_HousesTableName)
                && dsData != null
                && dsData.Tables.Contains(C_HousesTableName)
                )
            {
                DataTable dtSourceHouses = prmSiteControllersInfoResponse.dsData.Tables[C_HousesTableName];

                DataTable dtHouses = dsData.Tables[C_HousesTableName];

                if (dtSourceHouses.Rows.Count > 0)
                {
                    // Only the first incoming row is merged, and any further rows are ignored.
                    DataRow drSourceHouse = dtSourceHouses.Rows[0];

                    // House numbers are matched as text. When no stored row has the same number,
                    // nothing is added and the row merge ends.
                    DataRow drHouse = dtHouses.AsEnumerable().Where(row => row["House_Number"].ToString() == drSourceHouse["House_Number"].ToString()).FirstOrDefault();

                    if (drHouse != null)
                    {
                        // The loop walks the stored table's columns, so each of them must also
                        // exist in the incoming table or the indexer throws ArgumentException.
                        // Values are compared by ToString, so DBNull and an empty string count as
                        // equal. Every value is copied even when unchanged.
                        foreach (DataColumn dcCurrentColumn in dtHouses.Columns)
                        {
                            if (drHouse[dcCurrentColumn.ColumnName].ToString() != drSourceHouse[dcCurrentColumn.ColumnName].ToString())
                            {
                                isDataChanged = true;
                            }

                            drHouse[dcCurrentColumn.ColumnName] = drSourceHouse[dcCurrentColumn.ColumnName];
                        }
                    }
                }
            }

            if (prmSiteControllersInfoResponse != null && prmSiteControllersInfoResponse.DicHousesStatus != null)
            {
                if (prmSiteControllersInfoResponse.DicHousesStatus.Count > 0)
                {

                    if (DicHousesStatus == null)
                    {
                        DicHousesStatus = new Dictionary<int, clsHouseStatus>();
                    }

                    // Only the first key of the incoming dictionary is handled.
                    int HouseNumber = prmSiteControllersInfoResponse.DicHousesStatus.Keys.First();

                    if (DicHousesStatus.ContainsKey(HouseNumber))
                    {
                        // For a known house only ConnectionStatus is compared and copied; other
                        // members of the stored status stay as they were.
                        if (DicHousesStatus[HouseNumber].ConnectionStatus != prmSiteControllersInfoResponse.DicHousesStatus[HouseNumber].ConnectionStatus)
                        {
                            isDataChanged = true;
                        }

                        DicHousesStatus[HouseNumber].ConnectionStatus = prmSiteControllersInfoResponse.DicHousesStatus[HouseNumber].ConnectionStatus;
                    }
                    else
                    {
                        // An unknown house is added with the incoming status and always counts as
                        // a change.
                        DicHousesStatus.Add(HouseNumber, prmSiteControllersInfoResponse.DicHousesStatus[HouseNumber]);

                        isDataChanged = true;
                    }
                }
            }

            return isDataChanged;
        }
    }

    public class clsSwitchesAndRelaysExtension
    {
        public string ExtensionName { get; set; }

        public List<clsSwitchesAndRelaysGroup> Groups { get; set; }
    }

    /// <summary>
    /// Describes one grid column: name, header, display and edit formats, and default, minimum and
    /// maximum values kept as strings. It also holds a data type and start and end row and column
    /// indexes in the main table.
    /// </summary>
    public class clsTableColumnStructure
    {
        public string ColumnName { get; set; }

        public string HeaderText { get; set; }

        public string DisplayFormat { get; set; }

        public string EditFormat { get; set; }

        public int MainTable_StartColInd { get; set; }

        public int MainTable_EndColInd { get; set; }

        public int MainTable_StartRowInd { get; set; }

        public int MainTable_EndRowInd { get; set; }

        public string DefaultValue { get; set; }

        public string MinValue { get; set; }

        public string MaxValue { get; set; }

        public eDataType DataType { get; set; }
    }

    public class clsTableStructure
    {

    }

    /// <summary>
    /// One edited cell: row number, field name and the new value as an untyped object.
    /// </summary>
    public class clsSaveCommandDataGridChange
    {
        public int RowNum { set; get; }

        public string FieldName { set; get; }

        public object FieldValue { set; get; }
    }

    /// <summary>
    /// Parameters for reading one command's data, including the page number, the cache flags and
    /// the user's unit settings.
    /// </summary>
    public class clsGetCommandDataParams
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public int CommandID { set; get; }

        public bool IsSetPointCommand { set; get; }

        public string UserToken { get; set; }

        public int ClientLanguageIndex { get; set; }

        public string LanguageName { get; set; }

        public bool IsIgnoreCache { get; set; }

        public int PageNumber { get; set; }

        public bool IsLoadPageFromCache { get; set; }

        public clsMngIns_UnitConverterSettings UserUnitSettings { get; set; }
    }

    /// <summary>
    /// Parameters naming one value for one field in one row of a command, with the caller's token,
    /// language and unit settings.
    /// </summary>
    public class clsCheckValiditionParams
    {
        public int CommandID { set; get; }
        public int HouseNumber { set; get; }
        public int RoomNumber { set; get; }
        public short RowNum { set; get; }
        public string FieldName { set; get; }
        public object Value { set; get; }

        public string UserToken { get; set; }

        public int ClientLanguageIndex { get; set; }

        public string LanguageName { get; set; }
    
        public clsMngIns_UnitConverterSettings UserUnitSettings { get; set; }
    }

    /// <summary>
    /// Same identifying fields as the validation request but without a value, for asking the limits
    /// of one field.
    /// </summary>
    public class clsGetMinMaxValueParams
    {
        public int CommandID { set; get; }

        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public short RowNum { set; get; }

        public string FieldName { set; get; }

        public string UserToken { get; set; }

        public int ClientLanguageIndex { get; set; }

        public string LanguageName { get; set; }

        public clsMngIns_UnitConverterSettings UserUnitSettings { get; set; }
    }

    /// <summary>
    /// Cached command reply with its creation and update times and a map from string keys to unit
    /// types.
    /// </summary>
    public class clsCommandDataCache
    {
        public int CommandID { set; get; }

        public bool IsSettingCommand { set; get; }

        public bool IsSetPointCommand { set; get; }

        public DateTime CreatedDT { set; get; }

        public DateTime UpdatedDT { set; get; }

        public clsResponseCommandData CommandData { set; get; }

        public Dictionary<string, eUnitType> DicFieldsUnitTypes { set; get; }
    }

    /// <summary>
    /// This reply and the two after it tag a payload with a house and room: an overview status,
    /// system notifications or alarms.
    /// </summary>
    public class clsControllerDTResponse
    {
        public int HouseNumber { set; get; }
        public int RoomNumber { set; get; }
        public clsOverviewStatus OverviewStatus { set; get; }
    }

    public class clsSystemNotificationReponse
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public List<clsSystemNotification> LsNotification { set; get; }
    }

    public class clsAlarmReponse
    {
        public int HouseNumber { set; get; }

        public int RoomNumber { set; get; }

        public List<AlarmData> LsAlarm { set; get; }
    }

    /// <summary>
    /// Holds a user's unit choices. Unlike clsMng_UnitsConverter, every SetUnits overload here ends
    /// by calling Set_Metric_Or_NonMetric_UnitTypes, except the clsUnits overload when its argument
    /// is null.
    /// </summary>
    public class clsMngIns_UnitConverterSettings
    {
        public eTempUnits TemperatureUnit { get; set; }

        public eWeightUnits WeightUnit { get; set; }

        public ePressureUnits PressureUnit { get; set; }

        public eCapacityUnits CapacityUnit { get; set; }

        public eLengthUnits LengthUnit { get; set; }

        public eVolumeFluidUnits VolumeFluidUnit { get; set; }

        public eSpeedUnits SpeedUnit { get; set; }

        public eRainUnits RainUnit { get; set; }

        public string UnitsStr
        {
            get
            {
                // Joins eight Name.Number pairs with dots, giving sixteen dot-separated parts. A
                // default instance starts with "Celsius." and Celsius's number, then ".Kg." and
                // Kg's number, and so on. An undefined enum value prints as its number in both
                // places.
                return string.Concat(
                     string.Format("{0}.{1}", TemperatureUnit, (int)TemperatureUnit),
                     string.Format(".{0}.{1}", WeightUnit, (int)WeightUnit),
                     string.Format(".{0}.{1}", PressureUnit, (int)PressureUnit),
                     string.Format(".{0}.{1}", CapacityUnit, (int)CapacityUnit),
                     string.Format(".{0}.{1}", LengthUnit, (int)LengthUnit),
                     string.Format(".{0}.{1}", VolumeFluidUnit, (int)VolumeFluidUnit),
                     string.Format(".{0}.{1}", SpeedUnit, (int)SpeedUnit),
                     string.Format(".{0}.{1}", RainUnit, (int)RainUnit)
                    );
            }
        }

        public clsMngIns_UnitConverterSettings()
        {
            TemperatureUnit = eTempUnits.Celsius;
            WeightUnit = eWeightUnits.Kg;
            PressureUnit = ePressureUnits.PSI;
            CapacityUnit = eCapacityUnits.KwCoolingHeat;
            LengthUnit = eLengthUnits.METERIC;
            VolumeFluidUnit = eVolumeFluidUnits.Litter;
            // Speed starts at KM_H here, not M_SEC as in clsMng_UnitsConverter.
            SpeedUnit = eSpeedUnits.KM_H;
            RainUnit = eRainUnits.MM;
        }

        /// <summary>
        /// The weight, capacity and volume passed in can be overwritten right away by
        /// Set_Metric_Or_NonMetric_UnitTypes.
        /// </summary>
        public void SetUnits(eTempUnits prmTemperatureUnit, eWeightUnits prmWeightUnit, ePressureUnits prmPressureUnit, eCapacityUnits prmCapacityUnit, eLengthUnits prmLengthUnit, eVolumeFluidUnits prmVolumeFluidUnits, eSpeedUnits prmSpeedUnit, eRainUnits prmRainUnit)
        {
            TemperatureUnit = prmTemperatureUnit;
            WeightUnit = prmWeightUnit;
            PressureUnit = prmPressureUnit;
            CapacityUnit = prmCapacityUnit;
            LengthUnit = prmLengthUnit;
            VolumeFluidUnit = prmVolumeFluidUnits;
            SpeedUnit = prmSpeedUnit;
            RainUnit = prmRainUnit;

            Set_Metric_Or_NonMetric_UnitTypes();
        }

        public void SetUnits(clsUnits prmUnits)
        {
            // A null units object leaves every unit unchanged. Otherwise rain is set to MM
            // whatever the source holds.
            if (prmUnits != null)
            {
                TemperatureUnit = prmUnits.TemperatureUnit;
                WeightUnit = prmUnits.WeightUnit;
                PressureUnit = prmUnits.PressureUnit;
                CapacityUnit = prmUnits.CapacityUnit;
                LengthUnit = prmUnits.LengthUnit;
                VolumeFluidUnit = prmUnits.VolumeFluidUnits;
                SpeedUnit = prmUnits.SpeedUnit;
                RainUnit = eRainUnits.MM;

                Set_Metric_Or_NonMetric_UnitTypes();
            }
        }

        public void SetUnits(DataRow prmDrSetting)
        {
            // A missing column, a cell that is not an integer, or a number that is not a defined
            // member leaves that unit as it was.
            int IntValue = 0;

            if (prmDrSetting.Table.Columns.Contains("TempUnit") && int.TryParse(prmDrSetting["TempUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(eTempUnits), IntValue))
            {
                TemperatureUnit = (eTempUnits)IntValue;
            }

            if (prmDrSetting.Table.Columns.Contains("WeightUnit") && int.TryParse(prmDrSetting["WeightUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(eWeightUnits), IntValue))
            {
                WeightUnit = (eWeightUnits)IntValue;
            }

            if (prmDrSetting.Table.Columns.Contains("PressureUnit") && int.TryParse(prmDrSetting["PressureUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(ePressureUnits), IntValue))
            {
                PressureUnit = (ePressureUnits)IntValue;
            }

            if (prmDrSetting.Table.Columns.Contains("CapacityUnit") && int.TryParse(prmDrSetting["CapacityUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(eCapacityUnits), IntValue))
            {
                CapacityUnit = (eCapacityUnits)IntValue;
            }

            // FanAirCapacity is read after CapacityUnit, so when both hold valid values the
            // FanAirCapacity value wins.
            if (prmDrSetting.Table.Columns.Contains("FanAirCapacity") && int.TryParse(prmDrSetting["FanAirCapacity"].ToString(), out IntValue) && Enum.IsDefined(typeof(eCapacityUnits), IntValue))
            {
                CapacityUnit = (eCapacityUnits)IntValue;
            }

            if (prmDrSetting.Table.Columns.Contains("LengthUnit") && int.TryParse(prmDrSetting["LengthUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(eLengthUnits), IntValue))
            {
                LengthUnit = (eLengthUnits)IntValue;
            }

            if (prmDrSetting.Table.Columns.Contains("VolumeUnit") && int.TryParse(prmDrSetting["VolumeUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(eVolumeFluidUnits), IntValue))
            {
                VolumeFluidUnit = (eVolumeFluidUnits)IntValue;
            }

            if (prmDrSetting.Table.Columns.Contains("WindSpeedUnit") && int.TryParse(prmDrSetting["WindSpeedUnit"].ToString(), out IntValue) && Enum.IsDefined(typeof(eSpeedUnits), IntValue))
            {
                SpeedUnit = (eSpeedUnits)IntValue;
            }

            // Likewise, WindSpeedUnity overrides WindSpeedUnit when both hold valid values.
            if (prmDrSetting.Table.Columns.Contains("WindSpeedUnity") && int.TryParse(prmDrSetting["WindSpeedUnity"].ToString(), out IntValue) && Enum.IsDefined(typeof(eSpeedUnits), IntValue))
            {
                SpeedUnit = (eSpeedUnits)IntValue;
            }

            RainUnit = eRainUnits.MM;

            Set_Metric_Or_NonMetric_UnitTypes();
        }

        /// <summary>
        /// Makes sure that the units that are always change together
        /// are of the same unit type group (non metric, metric), otherwise
        /// the program may show wrong value.
        /// </summary>
        public void Set_Metric_Or_NonMetric_UnitTypes()
        {
            // In the TouchController runtime mode the three units keep whatever was set. In any
            // other mode, METERIC length picks Kg, KwCoolingHeat and Litter, and any other length
            // picks Lb, BTU and Gallon.
            if (clsMngStat_AppSettings.RuntimeMode != eRuntimeModes.TouchController)
            {
                if (LengthUnit == eLengthUnits.METERIC) // Metric
                {
                    WeightUnit = eWeightUnits.Kg;
                    CapacityUnit = eCapacityUnits.KwCoolingHeat;
                    VolumeFluidUnit = eVolumeFluidUnits.Litter;
                }
                else // Non metric
                {
                    WeightUnit = eWeightUnits.Lb;
                    CapacityUnit = eCapacityUnits.BTU;
                    VolumeFluidUnit = eVolumeFluidUnits.Gallon;
                }
            }
        }
    }
}
