using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.IO;
using System.Windows.Forms;
using TeldaRo;
using System.Reflection;

namespace DalnoMex
{
    /// <summary>
    /// Holds some of the constants used in the project
    /// </summary>
    public static class modConsts
    {

        public const byte MAX_CONTROLLERS = 63;
        public const byte MAX_SECONDERY3_CONTROLLERS = 4;

        public const short COMM_ALARM = 5;
        public const short TOTAL_MENUS = 24;
        public const short NUM_OF_LAYERS = 4;
        public const short NUM_OF_CONNECTIONS_TYPE = 6;

        public const string DDriveLogsFolder = "D:\\WebApps\\VELVONO\\ValbeTix\\";

    #region Folders Path

        public static string ApplicationDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) +
                                                          "\\" + Assembly.GetExecutingAssembly().GetName().Name + "\\";

        public static string LanguageFolder = ApplicationDataFolder + "LanguageFiles\\";
        public static string SettingFolder = ApplicationDataFolder + "Setting\\";
        public static string XMLFolder = ApplicationDataFolder + "Xml\\";
        public static string MetadataFolder = ApplicationDataFolder + "Setting\\Metadata\\";
        public static string DBFolder = ApplicationDataFolder + "DB\\";
        public static string HistoryFolder = ApplicationDataFolder + "History\\";
        public static string LogsFolder = ApplicationDataFolder + "Logs\\";
        public static string OfflineFolder = ApplicationDataFolder + "Offline\\";
        public static string SkinFolder = ApplicationDataFolder + "Skins\\";
        public static string ManualsFolder = ApplicationDataFolder + "Manuals\\";
        public static string UpdateFolder = ApplicationDataFolder + "Update\\";
        public static string TestingFolder = ApplicationDataFolder + "Testing\\";
        public static string SpecialSkinFolder = SkinFolder + "Skin";

        // added for FaSt communication
        public static string ProtocolInboxFolder = ApplicationDataFolder + "ProtocolInbox\\";
        public static string ProtocolOutboxFolder = ApplicationDataFolder + "ProtocolOutbox\\";
        public static string ProtocolCompleteFolder = ApplicationDataFolder + "GW_Complete\\";
        public static string ProtocolErrorFolder = ApplicationDataFolder + "ProtocolError\\";

#endregion


    }

    /// <summary>
    /// MainScreenParameterDefinition struct hold all info of specific parameter
    /// </summary>
    public struct MainScreenParameterDefinition
    {
        /// <summary>
        /// Name of parameter such as: Supply External PH
        /// </summary>
        public string ParameterName;
        /// <summary>
        /// parameter key in the appropriate group
        /// </summary>
        public string ParameterKey;
        /// <summary>
        /// Is parameter display
        /// </summary>
        public Boolean ParameterIsDisplay;
        /// <summary>
        /// Is the parameter is relevant
        /// </summary>
        public bool IsRelevant;

        /// <summary>
        /// Copy all information
        /// </summary>
        /// <param name="Src"></param>
        public void  Copy(MainScreenParameterDefinition Src)
        {
            ParameterName = Src.ParameterName;
            ParameterKey = Src.ParameterKey;
            ParameterIsDisplay = Src.ParameterIsDisplay;
            IsRelevant = Src.IsRelevant;
        }

        /// <summary>
        /// Update Display status
        /// </summary>
        /// <param name="value"></param>
        public void UpdateDisplayStatus(Boolean value)
        {
            ParameterIsDisplay = value;
        }

        /// <summary>
        /// Update relevant status
        /// </summary>
        /// <param name="value"></param>
        public void UpdateRelevantStatus(Boolean value)
        {
            IsRelevant = value;
        }
    }

    /// <summary>
    /// ControllerInfo holds all or most important information about specific controller
    /// </summary>
    public class ControllerInfo
    {
        public int ControllerID;                // controller ID - pipe address / modbus ID                
        public string ControllerName;
        public string strControllerType;

        public int ControllerMemoryVersion;
        public int ControllerVersionMajor;
        public int ControllerVersionMinor;
        public int ControllerVersionRevision;
        public byte MainScreenIndex;
        public string ClassName;                // Place a holder for various control that can represent the controller
        public ControllerType ControllerType;
        public object TheMenu = null;
        public int RoomNumber = 0;

        public ControllerInfo()
        {
            ControllerName = "";
        }

        public ControllerInfo(ControllerInfo _ControllerInfo)
        {
            ControllerName = "";
            strControllerType = _ControllerInfo.strControllerType;
            MainScreenIndex = 1;
            ControllerType = (ControllerType)Enum.Parse(ControllerType.GetType(), _ControllerInfo.strControllerType);
            ControllerVersionMajor = _ControllerInfo.ControllerVersionMajor;
            ControllerVersionMinor = _ControllerInfo.ControllerVersionMinor;
            ControllerVersionRevision = _ControllerInfo.ControllerVersionRevision;
            ControllerID = _ControllerInfo.ControllerID;
        }

        public ControllerInfo(ControllerType _ControllerType, short _ControllerVersionMajor, short _ControllerVersionMinor, short _ControllerVersionRevision)
        {
            ControllerName = "";
            MainScreenIndex = 1;
            ControllerType = _ControllerType;
            strControllerType = _ControllerType.ToString();
            ControllerVersionMajor = _ControllerVersionMajor;
            ControllerVersionMinor = _ControllerVersionMinor;
            ControllerVersionRevision = _ControllerVersionRevision;
        }

        public ControllerInfo(ControllerType ControllerType, int ControlelrMajor, int ControlelrMinor, int ControlelrRevision, byte MainScreenIndex, int MemoryVersion)
        {
            // We need to create a constractor for a simulated controller e.g. E-Adapt virtual controller
            // we need to setup only the type of controller the version of controller and the main index screen if requested.

            strControllerType = ControllerType.ToString();
            this.ControllerType = ControllerType;
            this.MainScreenIndex = MainScreenIndex;
            ControllerVersionMajor = ControlelrMajor;
            ControllerVersionMinor = ControlelrMinor;
            ControllerVersionRevision = ControlelrRevision;
            ControllerMemoryVersion = MemoryVersion;
        }

        public void initialize()
        {
            ControllerName = "";
            strControllerType = "NONE";
            MainScreenIndex = 1;
        }

        public Boolean IsNothing()
        {
            if (string.IsNullOrEmpty(strControllerType) && ControllerType == ControllerType.None && ControllerVersionMajor == 0)
                return true;
            else
                return false;
        }

        public Boolean IsEqual(ControllerInfo HouseData, ControllerInfoCheckLevel LevelOfCheck = ControllerInfoCheckLevel.CheckAll)
        {
            if (strControllerType != HouseData.strControllerType && LevelOfCheck != ControllerInfoCheckLevel.CheckIDOnly && 
                LevelOfCheck != ControllerInfoCheckLevel.CheckProcessTypeDiffOnly)
                return false;

            switch (LevelOfCheck)
            {
                case ControllerInfoCheckLevel.CheckTypeOnly:
                    if (strControllerType != HouseData.strControllerType)
                        return false;
                    break;

                case ControllerInfoCheckLevel.CheckIDOnly:
                    return CheckID(HouseData.ControllerID);

                case ControllerInfoCheckLevel.CheckAll:
                    if (!CheckMajorAndMinorAndID(HouseData))
                        return false;
                    if (ControllerVersionRevision != HouseData.ControllerVersionRevision)
                        return false;
                    break;

                case ControllerInfoCheckLevel.CheckMajorOnly:
                    if (ControllerVersionMajor != HouseData.ControllerVersionMajor)
                        return false;
                    break;

                case ControllerInfoCheckLevel.CheckMajorAndMinor:
                    return CheckMajorAndMinor(HouseData);

                case ControllerInfoCheckLevel.CheckMajorAndID:
                    if (!CheckID(HouseData.ControllerID))
                        return false;
                    if (ControllerVersionMajor != HouseData.ControllerVersionMajor)
                        return false;
                    break;

                case ControllerInfoCheckLevel.CheckMajorAndMinorAndID:
                    if (!CheckID(HouseData.ControllerID))
                        return false;
                    if (!CheckMajorAndMinor(HouseData))
                        return false;
                    break;

                    // special condition , because F4 controller should be compareble to P5 controller
                    // the result should be if the controller type belong to platinum type , then minor and revision must be equal
                    // and Major can be 3 - for P5 and 4 - for F4
                case ControllerInfoCheckLevel.CheckProcessTypeDiffOnly:
                    bool thisFam = false;
                    bool hdFam = false;

                    if (!(Utilities.IsPLatinumFamily(ControllerType) || Utilities.IsPLatinumFamily(HouseData.ControllerType)))
                        return false;

                    if (ControllerVersionMinor != HouseData.ControllerVersionMinor)
                        return false;
                    if (ControllerVersionRevision != HouseData.ControllerVersionRevision)
                        return false;

                    if (ControllerVersionMajor == HouseData.ControllerVersionMajor)
                        return true;
                    if (ControllerVersionMajor == 4 || HouseData.ControllerVersionMajor == 4)
                        thisFam = true;
                    if (ControllerVersionMajor == 3 || HouseData.ControllerVersionMajor == 3)
                        hdFam = true;
                    if (thisFam && hdFam)
                        return true;

                    return false;
            }

            return true;
        }

        private Boolean CheckID(int ControllerID)
        {
            if (this.ControllerID != ControllerID)
                return false;

            return true;
        }

        private Boolean CheckMajorAndMinor(ControllerInfo HouseData)
        {
            if (ControllerVersionMajor != HouseData.ControllerVersionMajor)
                return false;

            if (ControllerVersionMinor != HouseData.ControllerVersionMinor)
                return false;

            return true;
        }

        private Boolean CheckMajorAndMinorAndID(ControllerInfo HouseData)
        {
            if (ControllerID != HouseData.ControllerID)
                return false;

            if (!CheckMajorAndMinor(HouseData))
                return false;

            return true;
        }
    }

    public class ExtandControllerInfo : ControllerInfo
    {
        public string strTemperatureUnit {get;set;}
        public string strPressureUnit {get;set;}
        public string strLengthUnit {get;set;}
        public string strCapcityUnit {get;set;}
        public string strWeightUnit {get;set;}
        public string strVolumeUnit{get;set;}

        /// <summary>
        /// Initilize all members to default value
        /// </summary>
        public ExtandControllerInfo()
        {

        }

        /// <summary>
        /// Contracture for extended controller info
        /// </summary>
        /// <param name="_ControllerInfo">Structure of controller info to copy \ initilize</param>
        /// <param name="TemperatureUnit">Temperture resolution</param>
        /// <param name="PressureUnit">Pressure resolution</param>
        /// <param name="LengthUnit">Length resolution</param>
        /// <param name="CapcityUnit">Capacity resolution</param>
        /// <param name="WeightUnit">Weight resolution</param>
        /// <param name="VolumeUnit">Volume resolution</param>
        public ExtandControllerInfo(ControllerInfo _ControllerInfo, string TemperatureUnit, string PressureUnit, string LengthUnit, 
                                    string CapcityUnit, string WeightUnit, string VolumeUnit)
            : base(_ControllerInfo)
        {
           strTemperatureUnit = TemperatureUnit;
           strPressureUnit = PressureUnit;
           strLengthUnit = LengthUnit;
           strCapcityUnit = CapcityUnit;
           strWeightUnit = WeightUnit;
           strVolumeUnit = VolumeUnit;
        }

        public ExtandControllerInfo(ControllerInfo _ControllerInfo, ExtandControllerInfo _ExtControllerInfo)
            : base(_ControllerInfo)
        {
            strTemperatureUnit = _ExtControllerInfo.strTemperatureUnit;
            strPressureUnit = _ExtControllerInfo.strPressureUnit;
            strLengthUnit = _ExtControllerInfo.strLengthUnit;
            strCapcityUnit = _ExtControllerInfo.strCapcityUnit;
            strWeightUnit = _ExtControllerInfo.strWeightUnit;
            strVolumeUnit = _ExtControllerInfo.strVolumeUnit;
        }
    }

    public struct ControllerLanguage
    {
        public string key;
        public Lang SelectedLanguage;
        public List<string> KeyLanguagesStr;

        public ControllerLanguage(Lang DisplayedLanguage)
            : this()
        {

            SelectedLanguage = DisplayedLanguage;
            KeyLanguagesStr = new List<string>();
        }
    }
    
    /// <summary>
    /// Grid Event Handler Definintion
    /// </summary>
    public struct TableGridEventsHandlerDefinition
    {
        public DataGridViewEvents GridEvent;
        public Action<object> EventHandler;
        public Boolean PerformActionInUpperLevel;
        public ActionToPerformInUpperLevel ActionToPerform;
        public List<int> ActionColumns;
        public List<int> ActionRows;
        public List<object> ActionData;

        public TableGridEventsHandlerDefinition(byte dummy)
            : this()
        {
            ActionColumns = new List<int>();
            ActionRows = new List<int>();
            ActionData = new List<object>();
        }
    }


    /// <summary>
    /// DevicesGroup represents group of device layout mapping
    /// </summary>
    public class DevicesGroup
    {
        private readonly List<DeviceGroupDefinition> m_listObjOutputDevicesGroupsMap;
        private readonly List<DeviceGroupDefinition> m_listObjInputDevicesGroupsMap;

        public DevicesGroup()
        {
            // Default Constarctor
            m_listObjOutputDevicesGroupsMap = new List<DeviceGroupDefinition>();
            m_listObjInputDevicesGroupsMap = new List<DeviceGroupDefinition>();
        }

        /// <summary>
        /// Construct the devices group from config file
        /// </summary>
        /// <param name="ConfigFile"></param>
        public DevicesGroup(string ConfigFile)
        {
            if (File.Exists(ConfigFile))
            {
            }

            m_listObjOutputDevicesGroupsMap = new List<DeviceGroupDefinition>();
            m_listObjInputDevicesGroupsMap = new List<DeviceGroupDefinition>();
        }

        public List<DeviceGroupDefinition> OutputDevicesGroupMap
        {
            get { return m_listObjOutputDevicesGroupsMap; }
            set
            {
                if (value == m_listObjOutputDevicesGroupsMap) return;
                m_listObjOutputDevicesGroupsMap.Clear();
                m_listObjOutputDevicesGroupsMap.AddRange(value);
            }
        }

        public List<DeviceGroupDefinition> InoutDevicesGroupMap
        {
            get { return m_listObjInputDevicesGroupsMap; }
            set
            {
                if (value == m_listObjInputDevicesGroupsMap) return;
                m_listObjInputDevicesGroupsMap.Clear();
                m_listObjInputDevicesGroupsMap.AddRange(value);
            }
        }

        private void Load()
        {
        }
    }

    /// <summary>
    /// Decvice Config Data
    /// </summary>
    public struct DeviceConfigData
    {
        public DeviceID DeviceID;
        public short AbsChannel;
        public short CardSlotNumber;
        public short CardNumber;
        public short BoxNumber;
        public RelayCardType CardType;
        public byte NormalyClose;   /* when value is 1 it meens that we do not change the state of the output */
        public CARD_KIND CardKind;
        public float MinimumVolt_Out;
        public float MaximumVolt_Out;

        public TypeOfIO InputOrOutput
        {
            get
            {
                if (CardKind == CARD_KIND.ANALOG_OUT_CARD || CardKind == CARD_KIND.RELAY_CARD || CardKind == CARD_KIND.VIRTUAL_CARD)
                    return TypeOfIO.Output;
                else
                    return TypeOfIO.Input;
            }
        }

        public short Number
        {
            get { return (short)(DeviceID.DeviceNumber + 1); }
        }
    }

    public struct CardAttribute
    {
        public int CardFirstAbsChannel;
        public CARD_KIND CardKind;
        public byte CardEnumNum;
        public byte CardBox;
        public byte CardSlotNumber;
        public byte CardTotalChannels;
        public RelayCardType CardSubType;
        public byte CardError;

        public TypeOfIO InputOrOutput
        {
            get
            {
                if (CardKind == CARD_KIND.ANALOG_OUT_CARD || CardKind == CARD_KIND.RELAY_CARD || CardKind == CARD_KIND.VIRTUAL_CARD)
                    return TypeOfIO.Output;
                else
                    return TypeOfIO.Input;
            }
        }
    }

    /// <summary>
    /// Cards Config Data General structure and attributes
    /// </summary>
    public class CardsConfigData
    {
        private readonly List<CardAttribute> m_listObjCardMap;

        /// <summary>
        /// Default and only one constractor for initilizing members
        /// </summary>
        public CardsConfigData()
        {
            m_listObjCardMap = new List<CardAttribute>();
        }

        /// <summary>
        /// Cards config map holds a specific cards configurations
        /// Card index usage
        /// Index[0] - Not to be used!
        /// Index[1] - Virtual Cards (after phase 1)
        /// Index[2,3] - Relay output cards
        /// Index[4,5,6] - Analog output cards
        /// Index[7,8,9,10] - Digital input cards
        /// Index[11,12,13,14] - Analog input cards
        /// Index[15,16,17,18] - Analog Ymit input cards
        /// </summary>
        public List<CardAttribute> CardsMap
        {
            get { return m_listObjCardMap; }
            set
            {
                m_listObjCardMap.Clear();
                m_listObjCardMap.AddRange(value);
            }
        }

        /// <summary>
        /// Represents the number of cards configured in the system
        /// Hold the last index in the general card configuration structure
        /// </summary>
        public short TotalCards
        {
            get { return (short)(m_listObjCardMap.Count - 1); }
        }


        /// <summary>
        /// Indexer for GetCard config method
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public CardAttribute this[short index]
        {
            get { return m_listObjCardMap[index]; }
            set { m_listObjCardMap[index] = value; }
        }

        /// <summary>
        /// Indexer for Getting Specific card from the System Configuration card data
        /// This indexer will works only for genuine singletone cards like Virtual card
        /// Get Method only
        /// </summary>
        /// <param name="card">The type of card requested</param>
        /// <returns>Structure containing the configuration of requested card if exists</returns>
        public CardAttribute this[CARD_KIND card]
        {
            get { return m_listObjCardMap.First(x => x.CardKind == card); }
            set { }
        }

        /// <summary>
        /// Get Specific card card (First) config requeted
        /// </summary>
        /// <param name="card"></param>
        /// <returns></returns>
        public CardAttribute GetCardAttribute(CARD_KIND card)
        {
            return m_listObjCardMap.First(x => x.CardKind == card);
        }

        /// <summary>
        /// Get specific card Attributes
        /// </summary>
        /// <param name="card"></param>
        /// <param name="add"></param>
        /// <returns></returns>
        public CardAttribute GetCardAttribute(CARD_KIND card, byte add)
        {
            return m_listObjCardMap.First(x => (x.CardKind == card && x.CardSlotNumber == add));
        }

        /// <summary>
        /// Return List of cards configuration requiested
        /// </summary>
        /// <param name="CardType"></param>
        /// <returns></returns>
        public IEnumerable<CardAttribute> GetCardsAttributes(CARD_KIND CardType)
        {
            return m_listObjCardMap.Where(x => x.CardKind == CardType);
        }

        public void Add(CardAttribute item)
        {
            m_listObjCardMap.Add(item);
        }
    }
}
