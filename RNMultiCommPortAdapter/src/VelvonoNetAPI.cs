namespace RN_MultiCommPortAdapter
{
    #region Using
    using VelvonoCore;
    using GalneNix.GatewayCommObjects;
    using System;
    using System.Linq;
    using System.Reflection;
    using System.Runtime.CompilerServices;
    using System.Text;
    using System.Timers;
    using System.Xml.Linq;
    #endregion


    public delegate void DelegateWriteToLog(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0, bool write_anyway = false, bool ShowMiliSec = false, string debugModule = "", bool WriteToDebugModuleOnly = false, bool EmphasisMsg = false, bool IsInfo = true);
    public delegate void BytesReceivedEvent(int BytesReceived);
    public delegate void RNPErrorEvent(object objProtocolError);

    public class VelvonoNetAPI
    {

        #region Events

        public event BytesReceivedEvent BytesReceived;

        public event RNPErrorEvent RNPError;

        #endregion

        #region Properties
        
        public byte RequestStatus
        {
            get
            {
                return (byte)m_objRequestResult.result.eResultType;
            }
        }

        public ResultMessage result
        {
            get
            {
                return m_objRequestResult;
            }
        }


        #endregion

        #region Public Members

        public string sVelvonoNet_Timeout = "5";

        #endregion
        
        #region Private Members


        private MultiPortAPI m_objCommPortAddpter;

        private ResultMessage m_objRequestResult;

        private Logger m_objLogger = null;

        private DelegateWriteToLog m_funcWriteToLog;

        private object m_objSynckLock;

        private string m_strLoggerFile = "";

        private ProtocolType m_enumProtocolType = ProtocolType.RawData;

        private string m_strDebugFolder = "";

        #endregion

        #region Constructors
        /// <summary>
        /// constructor 
        /// </summary>
        /// <param name="WaitTimeOut">Time to wait for response after request complete by RW in ms</param>
        /// <param name="RequestFolder">Request folder name</param>
        /// <param name="ResponseFolder">Response folder name</param>
        /// <param name="CompleteFolder">Complete folder name</param>
        /// <param name="DumptFolder">Dump folder name</param>
        public VelvonoNetAPI(int WaitTimeOut,
                            string RequestFolder,
                            string ResponseFolder,
                            string CompleteFolder,
                            string DumptFolder,
                            int Baudrate,
                            int NumberOfRetrays = 5,
                            string LogsFolder = "",
                            bool IsXMLProtocol = true, string SavedFilesForDebugFolder = "")
        {
            this.m_objSynckLock = new Object();
            this.m_strDebugFolder = SavedFilesForDebugFolder;

            m_funcWriteToLog = WriteToLog;

            LoggerDefinition LoggerDef = new LoggerDefinition(LogsFolder, "RNMultiCommPortAddapter.log", Version(), LogsFolder + "Archive",
                                                              5, 100, true, false, true);

            this.m_objLogger = new VelvonoCore.Logger(LoggerDef);

            m_objRequestResult = new ResultMessage();
            WriteToLog("VelvonoNetAPI", "ctor", 0, 0, "Start RNP", 0, false, false, "", false, false, true);
            m_objCommPortAddpter = new MultiPortAPI(WaitTimeOut,
                                                    RequestFolder,
                                                    ResponseFolder,
                                                    CompleteFolder,
                                                    DumptFolder,
                                                    Baudrate,
                                                    NumberOfRetrays,
                                                    ref m_funcWriteToLog, //pass LogWriter methods
                                                    ""
                                                    );


            this.m_enumProtocolType = IsXMLProtocol ? ProtocolType.XMLData : ProtocolType.RawData;

        }
        #endregion
        #region Public Methods

        /// <summary>
        /// Ping Controller
        /// </summary>
        /// <param name="controllerID"> Controller ID</param>
        /// <returns> True is sucess, False is not</returns>
        public Boolean Ping(int controllerID, ref int ProtocolVersion, ref int ControlleType, ref bool BigEndian, bool PerformRealPing = false)
        {

            MessageType msgPing = MessageType.ReadMetaData;
            DeviceMetadData objMetaData = new DeviceMetadData();
            byte[] ByteArr = null;
            int Indx = 0;

            if (PerformRealPing)
                msgPing = MessageType.Ping;

            try
            {
                //execMessage is Blocking func
                m_objRequestResult = this.m_objCommPortAddpter.execMessage(msgPing, ByteArr, controllerID, 0, 11, 0, 0).Result;

                if (m_objRequestResult.isComplete)
                {
                    ByteArr = this.m_objRequestResult.ByteArr;
                    Tools.ElementConverterA<ushort>(ref ByteArr, ref objMetaData.ControllerType, Tools.DataDirection.INPUT, ref Indx);
                    Tools.ElementConverterA<ushort>(ref ByteArr, ref objMetaData.ControllerSubType, Tools.DataDirection.INPUT, ref Indx);
                    Tools.ElementConverterA<ushort>(ref ByteArr, ref objMetaData.ControllerID, Tools.DataDirection.INPUT, ref Indx);
                    Tools.ElementConverterA<byte>(ref ByteArr, ref objMetaData.deviceStatus, Tools.DataDirection.INPUT, ref Indx);
                    Tools.ElementConverterA<uint>(ref ByteArr, ref objMetaData.deviceSerialNumber, Tools.DataDirection.INPUT, ref Indx);

                    ControlleType = objMetaData.ControllerType;
                    BigEndian = false;
                    ProtocolVersion = 1;
                    if (objMetaData.deviceStatus == DS_CONNECTED)
                        return true;
                    else
                        return false;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                SetError(ex.ToString(), MethodBase.GetCurrentMethod().Name, ref m_objRequestResult);
                return false;
            }
        }

        /// <summary>
        /// Get a list of Controllers IDs. Response will be xml without Array tags
        /// </summary>
        /// <param name="ControllerResponse">Controllers IDs</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean GetControllers(ref XElement ControllerResponse, string msgName)
        {

            ResultMessage result = ExecuteRead(QueryType.Action, MethodBase.GetCurrentMethod().Name, ControllerResponse, 0, 0, (int)FIX_COMMANDS.VERSION, msgName,
                                               0, 0, 0);


            ControllerResponse = new XElement(result.xData);

            return result.isComplete;
        }

        /// <summary>
        /// Get a list of Controllers IDs. Response will be xml without Array tags
        /// </summary>
        /// <param name="ControllerResponse">Controllers IDs</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean GetRooms(ref XElement ControllerResponse, int controllerID, string msgName)
        {

            ResultMessage result = ExecuteRead(QueryType.Action, MethodBase.GetCurrentMethod().Name, ControllerResponse, controllerID, 0, 0, msgName,
                                               0, 0, 0);

            ControllerResponse = new XElement(result.xData);

            return result.isComplete;
        }

        /// <summary>
        /// Read 1 message
        /// </summary>
        /// <param name="ByteArr">Response</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="msgCommand">message command number</param>
        /// <param name="msgSize">message size</param>
        /// <param name="Offset">number of bytes to shift (offset)</param>
        /// <param name="CommandVersion">Message Version number</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean ReadMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {

            ExecuteRead(MessageType.ReadMessage, MethodBase.GetCurrentMethod().Name, ref ByteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion);

            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Read 1 message
        /// </summary>
        /// <param name="ControllerResponse">Response, currently not supported</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="RoomNumber">For future use</param>
        /// <param name="msgCommand">message command number</param>
        /// <param name="msgName">Message name</param>
        /// <param name="msgSize">message size</param>
        /// <param name="Offset">number of bytes to shift (offset)</param>
        /// <param name="CommandVersion">Message Version number</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean ReadMessage(ref XElement ControllerResponse, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            var result = ExecuteRead(QueryType.Get, MethodBase.GetCurrentMethod().Name, ControllerResponse, controllerID, RoomNumber, msgCommand,
                                     msgName, msgSize, Offset, CommandVersion);


            ControllerResponse = new XElement(result.xData);

            return result.isComplete;
        }

        public Boolean ReadMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion, bool notInUse)
        {
            ExecuteRead(MessageType.ReadMessage, MethodBase.GetCurrentMethod().Name, ref ByteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion);

            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Read the table size from the controller
        /// </summary>
        /// <param name="ByteArr">Response</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="msgCommand">Message command number</param>
        /// <param name="msgSize">Message size</param>
        /// <param name="CommandVersion">Message Version number</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean GetCommandSize(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int CommandVersion)
        {
            TableAttribute request = new TableAttribute();
            int Indx = 0;

            msgSize = 14;
            byte[] bytes = new byte[msgSize];
            ExecuteRead(MessageType.GetCommandSize, MethodBase.GetCurrentMethod().Name, ref bytes, controllerID, msgCommand, msgSize, 0, CommandVersion);
            if (m_objRequestResult.isComplete)
            {
                bytes = m_objRequestResult.ByteArr;
                Tools.ElementConverterA<uint>(ref bytes, ref request.Size, Tools.DataDirection.INPUT, ref Indx);
                Tools.ElementConverterA<uint>(ref bytes, ref request.TimeDate, Tools.DataDirection.INPUT, ref Indx);
                Tools.ElementConverterA<uint>(ref bytes, ref request.CRC, Tools.DataDirection.INPUT, ref Indx);
                Tools.ElementConverterA<byte>(ref bytes, ref request.CustomSize, Tools.DataDirection.INPUT, ref Indx);
                Tools.ElementConverterA<byte>(ref bytes, ref request.CustomData, Tools.DataDirection.INPUT, ref Indx);

                Array.Copy(bytes, 0, ByteArr, 0, 4);//copy commandSize only => first 4 bytes

                return true;
            }
            else
                return false;
        }



        /// <summary>
        /// Read Database message from controller
        /// </summary>
        /// <param name="ByteArr">Response</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="msgCommand">Message command number</param>
        /// <param name="msgSize">Message size</param>
        /// <param name="Offset">Number of bytes to shift (offset)</param>
        /// <param name="CommandVersion">Message Version number</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean ReadDBMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {

            ExecuteRead(MessageType.ReadDBMessage, MethodBase.GetCurrentMethod().Name, ref ByteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion);

            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Transmit message to controller
        /// </summary>
        /// <param name="ByteArr">Message as byte[]</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="msgCommand">Message command number</param>
        /// <param name="msgSize">Message size</param>
        /// <param name="Offset">Number of bytes to shift (offset)</param>
        /// <param name="CommandVersion">Message Version number</param>
        /// <param name="endOfDataToSendIndicator">Is last message?</param>
        /// <param name="tableDelay">Delay between table response and request confirmation</param>
        /// <returns>Succeess/Fail</returns>
        public Boolean TransmitMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion, Boolean endOfDataToSendIndicator, int tableDelay)
        {

            ExecuteRead(MessageType.TransmitMessage, MethodBase.GetCurrentMethod().Name, ref ByteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion);

            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Transmit message to controller
        /// </summary>
        /// <param name="data">Message as XML</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="RoomNumber">Reserved for future</param>
        /// <param name="msgCommand">Message command number</param>
        /// <param name="msgName">Message name</param>
        /// <param name="msgSize">Message size</param>
        /// <param name="Offset">Number of bytes to shift (offset)</param>
        /// <param name="CommandVersion">Message Version number</param>
        public Boolean TransmitMessage(XElement data, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {

            ResultMessage result = ExecuteRead(VelvonoNetAPI.QueryType.Set, MethodBase.GetCurrentMethod().Name, data, controllerID, RoomNumber, msgCommand, msgName, msgSize, Offset, CommandVersion);

            return result.isComplete;
        }

        /// <summary>
        /// Abort current Tx process
        /// </summary>
        public void AbortProtoclProcess()
        {

        }

        /// <summary>
        /// Resume current Tx process
        /// </summary>
        public void ResumeProtoclProcess()
        {
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Parse and fill MetaData response from Query
        /// </summary>
        private void ParseMetaDataResponse()
        {
        }

        /// <summary>
        /// Version
        /// </summary>
        private string Version()
        {
            String VersionField1 = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString();
            String VersionField2 = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString();
            String VersionField3 = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision.ToString();
            String VersionField = String.Format("{0:0}.{1:00}.{2:00}", Convert.ToInt32(VersionField1), Convert.ToInt32(VersionField2), Convert.ToInt32(VersionField3));
            int m_Version = Convert.ToInt32(VersionField.Replace(".", ""));

            return VersionField;
        }

        private void WriteToLog(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0, bool write_anyway = false, bool ShowMiliSec = false,
                                string debugModule = "", bool WriteToDebugModuleOnly = false, bool EmphasisMsg = false, bool IsInfo = true)
        {
            string LogLine = "";
            lock (m_objSynckLock)
            {
                 
                if (IsInfo)
                {
                    LogLine = m_objLogger.CreateLoggerInfoLine(module_nm, func_nm, control_num, table_number, log_str, attempt, write_anyway, ShowMiliSec, debugModule, WriteToDebugModuleOnly, EmphasisMsg);
                }
                else
                {
                    LogLine = m_objLogger.CreateLoggerErrorLine(module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec, debugModule);
                }
            }
            m_objLogger.WriteLine(LogLine);
        }

        /// <summary>
        /// Single function that executes all Gateway\Controller request.
        /// All DB requests are executed in synchronous way, no need for events
        /// </summary>
        /// <param name="ReadMessageType">Relevant request's command identifier</param>
        /// <param name="caller">Caller name</param>
        /// <param name="ByteArr">Request data as byte[], if Continues request - empty array, if not - must have data!</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="msgCommand">Request command identifier</param>
        /// <param name="msgSize">Request msg size</param>
        /// <param name="Offset">Offset</param>
        /// <param name="CommandVersion">Request command version</param>
        private void ExecuteRead(MessageType ReadMessageType, string caller, ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset,
                                                                int CommandVersion)
        {
            try
            {
                //execMessage is blocking func
                m_objRequestResult = this.m_objCommPortAddpter.execMessage(ReadMessageType, ByteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion).Result;

                ByteArr = m_objRequestResult.ByteArr;

            }
            catch (Exception ex)
            {

                SetError(ex.ToString(), caller, ref m_objRequestResult);
            }

        }

        /// <summary>
        /// Single function that executes all Gateway\Controller request. All DB requests are executed in syncronyous way, no need for events
        /// </summary>
        /// <param name="MessageQueryType">Equipement Room Get Action</param>
        /// <param name="ControllerResponse">Request data as XML. not supported.</param>
        /// <param name="controllerID">Controller ID</param>
        /// <param name="RoomNumber">Reserved for future</param>
        /// <param name="msgCommand">Request command identifier</param>
        /// <param name="msgName">Request Name, will be taken from RnProtocol under Tools directory</param>
        /// <param name="msgSize">Request msg size</param>
        /// <param name="Offset">Offset</param>
        /// <param name="CommandVersion">Request command version</param>
        private ResultMessage ExecuteRead(QueryType MessageQueryType, string caller, XElement ControllerResponse, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage msgResult = new ResultMessage();
            try
            {
                //execMessage is blocking func
                msgResult = this.m_objCommPortAddpter.execMessage(MessageQueryType, ControllerResponse, controllerID, RoomNumber, msgCommand, msgName,
                                                    msgSize, Offset, CommandVersion);

                if (msgResult.result.eResultType == resultType.OK)
                {
                    this.WriteToLog("VelvonoNetAPI", "ExecuteRead", 0, 0, "Response:\n" + msgResult.xData + "\n",0, true);

                    return msgResult;
                }
                else
                    SetError("Failed to received response from controller", caller, ref msgResult);
            }
            catch (Exception ex)
            {

                SetError(ex.ToString(), caller, ref msgResult);
            }

            return msgResult;
        }

        /// <summary>
        /// Set error message
        /// </summary>
        /// <param name="ErrorDescription">Error description</param>
        /// <param name="FunctionName">Calling method name</param>
        /// <param name="ErrResponse">Response</param>
        private void SetError(string ErrorDescription, string FunctionName, ref ResultMessage ErrResponse)
        {
            ErrResponse.isComplete = false;
            ErrResponse.result.sErrDateTime = DateTime.Now.ToString();
            ErrResponse.result.sErrDescription = ErrorDescription;
            ErrResponse.result.sMethodName = FunctionName;
        }

        #endregion

        #region ResultMessage

        public class ResultMessage
        {
            public byte[] ByteArr { get; set; }

            public XElement xData { get; set; }

            public Boolean isComplete { get; set; }

            public clsResult result { get; set; }

            public ResultMessage()
            {
                this.isComplete = false;
                Encoding encoding = Encoding.UTF8;
                this.ByteArr = encoding.GetBytes("");
                this.result = new clsResult();
                this.xData = new XElement("Result");
            }

            public ResultMessage(String ClassName)
            {
                this.isComplete = false;
                Encoding encoding = Encoding.UTF8;
                this.ByteArr = encoding.GetBytes("");
                this.result = new clsResult();
                this.result.sClassName = ClassName;
                this.xData = new XElement("Result");
            }
        }

        #endregion

        #region Privat Class

        /// <summary>
        /// This class helps us to parse the result message from Unit
        /// </summary>
        private class DeviceMetadData
        {
            //meta data message
            public ushort ControllerType;

            public ushort ControllerSubType;

            public ushort ControllerID;

            public byte deviceStatus;

            public uint deviceSerialNumber;
        }

        /// <summary>
        /// This class helps us to parse the result message from Unit
        /// </summary>
        private class TableAttribute
        {
            //Table Attriubute message
            public uint Size;

            public uint TimeDate;

            public uint CRC;

            public byte CustomSize;

            public byte CustomData;
        }

        #endregion

        #region Enums & Constant

        private const int DS_CONNECTED = 3;

        private enum ProtocolType
        {
            RawData = 0,
            XMLData = 1
        }

        private enum RxHEADER
        {//read only 
            Unit,
            UnitType,
            MessageVersion,
            MessageCommand,
            Answer = 4
        }

        private enum RESPONSE_MASKS : byte
        {
            ENDIAN_MASK = (byte)(1 << 7),
            UNIT_TYPE_MASK = (byte)(0x7F)

        }

        private enum FIX_COMMANDS : int
        {
            PING = 0,
            VERSION = 1
        }
        private enum FIX_COMMANDS_SIZE : int
        {
            PING = 1,
            VERSION = 1
        }
        private enum FIX_COMMANDS_VERSION : int
        {
            PING = 0,
            VERSION = 1
        }

        public class QueryType
        {
            private QueryType(string value) { Value = value; }

            //RnpMessages
            public string Value { get; set; }

            public static QueryType Action
            {
                get { return new QueryType("COMMAND_ACTION"); }

            }
            public static QueryType Get
            {
                get { return new QueryType("GET"); }
            }
            public static QueryType Set
            {
                get { return new QueryType("SET"); }
            }
        }

        public class MessageType
        {
            private MessageType(string value) { Value = value; }

            //RnpMessages
            public string Value { get; set; }

            public static MessageType Ping
            {
                get { return new MessageType("device_type"); }

            }
            public static MessageType ReadMetaData
            {
                get { return new MessageType("mdt"); }
            }
            public static MessageType ReadMessage
            {
                get { return new MessageType("get"); }
            }
            public static MessageType GetCommandSize
            {
                get { return new MessageType("attribute"); }
            }
            public static MessageType TransmitMessage
            {
                get { return new MessageType("set"); }
            }
            public static MessageType ReadDBMessage
            {
                get { return new MessageType("dbi"); }
            }
        }

        #endregion

    }

}
