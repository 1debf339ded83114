/*
 * Finds the serial ports and modems on a Windows machine by running WMI queries through one shared
 * ManagementObjectSearcher. It can then check each device by opening it with CreateFile, by
 * reading GetCommModemStatus, or by sending an AT command over a SerialPort. The public entry
 * point is QuerySystemPortsAndModem: outside test mode it runs at most one scan per 30 seconds,
 * records the port to skip, and picks a routine from the strategy names in CurrentPortsQueryMethod
 * and CurrentModemQueryMethod. Port scans fill _AllPortsFoundForTest and copy it into
 * m_listSerialPorts. Modem scans fill _AllModemsFoundForTest, narrow it into _ModemsList, and may
 * remove a confirmed modem's port from the serial list.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Principal;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using System.Collections.Generic;
using System.Management; // for devicescanner
using System.IO.Ports;

namespace DalnoMex
{
	// Program to find all connected devices.
	public class clsDeviceScanner
	{

		// function from missing win32 API declaration, only add function used
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern IntPtr CreateFile(string lpFileName, int dwDesiredAccess, int dwShareMode, IntPtr lpSecurityAttributes, int dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile);
		//	MUST HAVE METHOD BEFORE YOU OPEN THE COMMPORT
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool GetCommState(IntPtr nCid, ref DCB lpDCB);
		//THIS MUST BE USE TO SEE IF MODEM IS ON AND THERE ARE 56 BOTH FOR INTERNAL AND EXTERNAL MODEMS ,NOT EITHER VALUES
		[DllImport("kernel32", SetLastError = true, ExactSpelling = true, CharSet = CharSet.Ansi)]
		public static extern int GetCommModemStatus(int hFile, ref int lpModemStat);

		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool SetCommState(IntPtr nCid, ref DCB lpDCB);
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool GetCommTimeouts(IntPtr hFile, ref COMMTIMEOUTS lpCommTimeouts);
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool SetCommTimeouts(IntPtr hFile, ref COMMTIMEOUTS lpCommTimeouts);
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool WriteFile(IntPtr hFile, byte[] lpBuffer, int nNumberOfBytesToWrite, ref int lpNumberOfBytesWritten, IntPtr lpOverlapped);
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool ReadFile(IntPtr hFile, byte[] lpBuffer, int nNumberOfBytesToRead, ref int lpNumberOfBytesRead, IntPtr lpOverlapped);
		[DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
		public static extern bool CloseHandle(IntPtr hObject);

		private const bool CONNECTED = true;
		private const bool DISCONNECTED = false;

		/// <summary>
		/// 0x80000000 is larger than int.MaxValue, so unchecked is needed to store the bit pattern
		/// as a negative int. Combined with GENERIC_WRITE it gives the 0xC0000000 passed to
		/// CreateFile in PortExist and ModemExist.
		/// </summary>
		public const int GENERIC_READ = unchecked((int)0x80000000);

		public const int GENERIC_WRITE = 1073741824; //0x40000000

		/// <summary>
		/// CreateFile disposition that opens only a device that already exists and never creates
		/// one.
		/// </summary>
		public const int OPEN_EXISTING = 3;	

		public const int FILE_ATTRIBUTE_NORMAL = 0x80; // &H80

		/// <summary>
		/// NOPARITY and ONESTOPBIT are the Win32 encodings for the DCB Parity and StopBits bytes,
		/// where zero means none and one stop bit.
		/// </summary>
		public const int NOPARITY = 0;
		public const int ONESTOPBIT = 0;

		/// <summary>
		/// MS_CTS_ON and MS_DSR_ON are bits in the status word that GetCommModemStatus fills in.
		/// ModemExist only tests that word for non-zero, so any raised line counts.
		/// </summary>
		public const int MS_CTS_ON = 0x10;

		public const int MS_DSR_ON = 0x20;
		/// <summary>
		/// Chooses what QuerySystemPortsAndModem scans: modems only, ports only, or ports followed
		/// by modems.
		/// </summary>
		public enum _MODEMS_PORTS_SCAN : int
		{
			Modem = 0,
			Port = 1,
			Both = 2
		}

		private string _WMIqueryString; // is the query that will be passed to the ManagementObjectSearcher
		private string _WMIClass; // WMI class returned from Query search (SELECT class FROM WHERE)
		/// <summary>
		/// COM names from the wider PnP query in QueryVirtualPorts. A single null entry means
		/// nothing was found, and SystemVirtualPorts turns that into null.
		/// </summary>
		private string[] _VirtualPorts;
		/// <summary>
		/// _ModemsList holds the modems that passed the optional presence checks. It may be null
		/// when nothing was found, or a single entry with a null Name when every modem failed the
		/// open-file check.
		/// </summary>
		private _MODEM_DATA[] _VirtualModem;
		private _MODEM_DATA[] _ModemsList;
		private string[] _TotalPorts; // used to finally put all ports under one string
		/// <summary>
		/// Port name given to QuerySystemPortsAndModem. It is set only on a non-throttled, non-test
		/// scan, and CheckPortStatusByAPI calls ToUpper on it, so it must be assigned before a port
		/// check runs.
		/// </summary>
		private string _SkipPort;
		/// <summary>
		/// Raw modem results from the last WMI query, before any presence check. Query routines
		/// overwrite it, and the presence checks read it.
		/// </summary>
		private _MODEM_DATA[] _AllModemsFoundForTest;
		/// <summary>
		/// When this or m_boolTransportPortIsOpen is true, a confirmed modem's COM port is dropped
		/// from m_listSerialPorts. The AT check also uses it to accept the skip port without
		/// opening it.
		/// </summary>
		private bool m_intTransportConnectionStatus=false;
		private bool m_boolTransportPortIsOpen = false;

		/// <summary>
		/// Strategy names matched against the switch cases in QueryAllModems and QuerySerialPorts.
		/// Any unmatched value, including null from the parameterless constructor, falls to the
		/// default PnP query.
		/// </summary>
		private string _ModemQueryMethod;
		private string _PortsQueryMethod;

		/// <summary>
		/// Millisecond timestamp of the last completed scan. The second constructor sets it to -1
		/// so the first call always passes the 30-second gate.
		/// </summary>
		private long _LastScanTime;

		SerialPort _m_objSerialComm;
		private SerialPort m_objSerialComm
		{
			[System.Diagnostics.DebuggerNonUserCode()]
			get
			{
				return _m_objSerialComm;
			}
			// Swapping the port moves the DataReceived handler from the old instance to the new
			// one, so only the current port feeds m_strModemReadBuffer. Synchronized serializes
			// concurrent assignments.
			[System.Diagnostics.DebuggerNonUserCode()]
			[System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
			set
			{
				if (_m_objSerialComm != null)
					_m_objSerialComm.DataReceived -= m_objSerialComm_DataReceived;
				_m_objSerialComm = value;
				if (_m_objSerialComm != null)
					_m_objSerialComm.DataReceived += m_objSerialComm_DataReceived;
			}
		}
		/// <summary>
		/// Signalled by m_objSerialComm_DataReceived, which runs on a SerialPort event thread, when
		/// a complete modem reply arrives. WriteCommandToModem creates a fresh one before each
		/// command and waits on it.
		/// </summary>
		private System.Threading.ManualResetEvent m_objMre;
		/// <summary>
		/// Holds text received since the last command. Replies can arrive in pieces, so they are
		/// joined here until modem_respond recognises a result code.
		/// </summary>
		private string m_strModemReadBuffer = "";

		/// <summary>
		/// Every name here has a matching case in QueryAllModems. Adding a name without adding a
		/// case makes it fall through to Query_Modem_PNP.
		/// </summary>
		readonly string[] _MODEM_QUERY_METHODS = {
			"MQM_POTS",
			"MQM_POTS_WITH_OPEN_FILE",
			"MQM_POTS_WITH_AT_CMD",
			"MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD",
			"MQM_PNP",
			"MQM_PNP_WITH_OPEN_FILE",
			"MQM_PNP_WITH_AT_CMD",
			"MQM_PNP_WITH_OPEN_FILE_AND_AT_CMD",
			"MQM_PNP_AND_POTS",
			"MQM_PNP_AND_POTS_WITH_OPEN_FILE",
			"MQM_PNP_AND_POTS_WITH_AT_CMD",
			"MQM_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD"
		};
		/// <summary>
		/// Every name here has a matching case in QuerySerialPorts. A name that is missing there
		/// falls back to Query_Ports_PNP.
		/// </summary>
		readonly string[] _PORTS_QUERY_METHODS = {
			"PQM_PNP",
			"PQM_PNP_WITH_OPEN_FILE",
			"PQM_SERIAL",
			"PQM_SERIAL_WITH_OPEN_FILE",
			"PQM_SERIAL_OBJ_LIST",
			"PQM_SERIAL_OBJ_LIST_WITH_OPEN_FILE",
			"PQM_PNP_AND_SERIAL",
			"PQM_PNP_AND_SERIAL_WITH_OPEN_FILE"
		};

		/// <summary>
		/// Every query method sets QueryString and then calls Get on this single searcher, so only
		/// one query can be in progress per instance.
		/// </summary>
		readonly ManagementObjectSearcher _Searcher = new ManagementObjectSearcher();
		/// <summary>
		/// Filtered serial port list exposed through SystemSerialPorts. Port scans rebuild it, and
		/// modem checks may remove the ports that modems occupy.
		/// </summary>
		readonly List<string> m_listSerialPorts = new List<string>();

		readonly bool _LogMe = false;

		/// <summary>
		/// Raw port results from the last port query. CompletePortsList returns this list object
		/// itself, so callers see later rescans.
		/// </summary>
		readonly List<string> _AllPortsFoundForTest = new List<string>();

		Utilities.TransportDevices m_enumSelectedonectionType;

		/// <summary>
		/// Milliseconds WriteCommandToModem waits for a recognised modem reply, 500 unless the
		/// second constructor is given another value.
		/// </summary>
		readonly int m_intTimeoutWaitForModemResponse = 500;

		/// <summary>
		/// Mirrors the Win32 COMMTIMEOUTS layout, with all values in milliseconds, for
		/// GetCommTimeouts and SetCommTimeouts.
		/// </summary>
		public struct COMMTIMEOUTS
		{
			public int ReadIntervalTimeout;
			public int ReadTotalTimeoutMultiplier;
			public int ReadTotalTimeoutConstant;
			public int WriteTotalTimeoutMultiplier;
			public int WriteTotalTimeoutConstant;
		}

		// structure used with GetCommState and SetCommState functions to Config COM ports
		public struct DCB
		{
			/// <summary>
			/// Win32 expects DCBlength to hold the structure size before GetCommState or
			/// SetCommState is called. Field order must match the native layout.
			/// </summary>
			public int DCBlength;
			public int BaudRate;
			/// <summary>
			/// Holds all the DCB single-bit flags (fBinary, fParity, fDtrControl and so on) packed
			/// into one int, since C# has no bit fields.
			/// </summary>
			public int fBitFields;
			public short wReserved;
			public short XonLim;
			public short XoffLim;
			public byte ByteSize;
			public byte Parity;
			public byte StopBits;
			public byte XonChar;
			public byte XoffChar;
			public byte ErrorChar;
			public byte EofChar;
			public byte EvtChar;
			public short wReserved1;
		}

		/// <summary>
		/// Fills the arrays with one empty placeholder so the list properties report "nothing
		/// found" instead of failing before any scan. The query method strings stay null, so both
		/// dispatches use their default PnP queries.
		/// </summary>
		public clsDeviceScanner()
		{
			// Assigning through the property attaches the DataReceived handler that the AT command
			// test relies on.
			m_objSerialComm = new SerialPort();
			// initialize the variables
			// so if no query is successful, no errors will be thrown
			_Searcher.Query = new ObjectQuery();
			_VirtualPorts = new string[1];
			_TotalPorts = new string[1];
			_ModemsList = new _MODEM_DATA[1];
			_ModemsList[0] = new _MODEM_DATA {ComPortAttachedName = "", Name = "", IsInternal = false};


			_AllModemsFoundForTest = new _MODEM_DATA[1];
			_AllModemsFoundForTest[0] = new _MODEM_DATA { ComPortAttachedName = "", Name = "", IsInternal = false };

		}

		/// <summary>
		/// Same setup as the parameterless constructor, plus logging, connection status, both
		/// strategy names and the modem reply timeout. _LastScanTime = -1 forces the first
		/// QuerySystemPortsAndModem call to scan.
		/// </summary>
		public clsDeviceScanner(bool _TransportConnectionStatus, bool LogScanProcess, string ModemQueryMethod = "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD", string PortsQueryMethod = "PQM_PNP_WITH_OPEN_FILE", int TimeoutWaitForModemResponse = 500)
		{
			m_objSerialComm = new SerialPort();
			_Searcher.Query = new ObjectQuery();
			_VirtualPorts = new string[1];
			_TotalPorts = new string[1];
			_ModemsList = new _MODEM_DATA[1];
			_ModemsList[0] = new _MODEM_DATA { ComPortAttachedName = "", Name = "", IsInternal = false };

			_AllModemsFoundForTest = new _MODEM_DATA[1];
			_AllModemsFoundForTest[0] = new _MODEM_DATA { ComPortAttachedName = "", Name = "", IsInternal = false };

			_LogMe = LogScanProcess;

			m_intTransportConnectionStatus = _TransportConnectionStatus;


			_ModemQueryMethod = ModemQueryMethod;
			_PortsQueryMethod = PortsQueryMethod;
			_LastScanTime = -1;

			m_intTimeoutWaitForModemResponse = TimeoutWaitForModemResponse;
		}

		public Utilities.TransportDevices SelectedConnectionType
		{
			get
			{
				return m_enumSelectedonectionType;
			}
			set
			{
				m_enumSelectedonectionType = value;
			}
		}
		/// <summary>
		/// Exposes the millisecond timestamp of the last scan. Setting it lower, for example to -1,
		/// makes the next QuerySystemPortsAndModem call scan again.
		/// </summary>
		public int LastScanTime
		{
			get
			{
				return (int)_LastScanTime;
			}
			set
			{
				_LastScanTime = value;
			}
		}
		public string[] ModemQueryMethods
		{
			get
			{
				return _MODEM_QUERY_METHODS;
			}
		}
		public string CurrentModemQueryMethod
		{
			get
			{
				return _ModemQueryMethod;
			}
			// A null or empty value resets to the default strategy. Any other string is stored as
			// given, and an unknown name ends up in Query_Modem_PNP.
			set
			{
				if (string.IsNullOrEmpty(value))
					value = "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD";
				_ModemQueryMethod = value;
			}
		}
		public string[] PortsQueryMethods
		{
			get
			{
				return _PORTS_QUERY_METHODS;
			}
		}
		public string CurrentPortsQueryMethod
		{
			get
			{
				return _PortsQueryMethod;
			}
			set
			{
				if (string.IsNullOrEmpty(value))
					value = "PQM_PNP_WITH_OPEN_FILE";
				_PortsQueryMethod = value;
			}
		}

		public bool TransportConnectionStatus
		{
			get
			{
				return m_intTransportConnectionStatus;
			}
			set
			{
				m_intTransportConnectionStatus = value;
			}
		}

		public bool TransportPortIsOpen
		{
			set
			{
				m_boolTransportPortIsOpen = value;
			}
		}
		/// <summary>
		/// Reads and writes the WQL text of the shared searcher, so assigning it changes what the
		/// next _Searcher.Get runs.
		/// </summary>
		public string QueryString
		{
			get
			{
				return _Searcher.Query.QueryString;
			}
			set
			{
				_Searcher.Query.QueryString = value;
			}
		}
		/// <summary>
		/// Returns null when the list is empty, otherwise a new array, so callers cannot change
		/// m_listSerialPorts through the result.
		/// </summary>
		public string[] SystemSerialPorts
		{
			get
			{
				if (m_listSerialPorts.Count == 0)
				{
					return null;
				}
				else
				{
					return m_listSerialPorts.ToArray();
				}
			}
		}
		public string[] SystemVirtualPorts
		{
			get
			{
				// The constructor's placeholder is one null element. That state, and a query whose
				// only result had no COM name, both read as null.
				if (_VirtualPorts.Length == 1 && string.IsNullOrEmpty(_VirtualPorts[0]))
				{
					return null;
				}
				else
				{
					return _VirtualPorts;
				}
			}
		}
		/// <summary>
		/// Concatenates serial ports and then virtual ports into _TotalPorts without removing
		/// duplicates. For example, serial [COM1, COM3] and virtual [COM3] give [COM1, COM3, COM3].
		/// It returns null only when both sources are null.
		/// </summary>
		public string[] PortsList
		{
			get
			{
				// takes the values from SystemSerialPorts and SystemVirtualPorts
				// and puts them into one variable
				if (SystemSerialPorts == null && SystemVirtualPorts == null)
				{
					return null;
				}
				else
				{
					// both querys found items, place them into one string
					bool Exist = false;
					short index = 0;
					if (SystemSerialPorts != null)
					{
						_TotalPorts = new string[m_listSerialPorts.Count]; 
						m_listSerialPorts.CopyTo(_TotalPorts, index);
						Exist = true;
					}
					if (SystemVirtualPorts != null)
					{

						if (Exist)
						{
							// we need to append
							index = (short)_TotalPorts.Length;
							Array.Resize(ref _TotalPorts, _TotalPorts.Length + _VirtualPorts.Length);
							_VirtualPorts.CopyTo(_TotalPorts, index);
						}
						else
						{
							_TotalPorts = new string[_VirtualPorts.Length];
							_VirtualPorts.CopyTo(_TotalPorts, index);
							Exist = true;
						}
					}
					return _TotalPorts;
				}
			}
		}
		public string[] ModemsList
		{
			get
			{
				if (_ModemsList == null)
				{
					return null;
				}
				else
				{
					// When _ModemsList holds only the empty placeholder, the caller gets an array
					// containing one null element, not null.
					string[] Ret_list = new string[1];
					// views the structure ModemsList
					if (_ModemsList.Length == 1 && string.IsNullOrEmpty(_ModemsList[0].Name))
						return Ret_list;
					else
					{
						Ret_list = new string[_ModemsList.Length];
						for (int count = 0; count < _ModemsList.Length; count++)
							Ret_list[count] = _ModemsList[count].Name;
					}
					return Ret_list;
				}
			}
		}

		/// <summary>
		/// Mirrors ModemsList but returns each modem's attached COM port, so both arrays line up
		/// index by index.
		/// </summary>
		public string[] ModemsPortsList
		{
			get
			{
				if (_ModemsList == null)
				{
					return null;
				}
				else
				{
					string[] Ret_list = new string[1];
					// views the structure ModemsList
					if (_ModemsList.Length == 1 && string.IsNullOrEmpty(_ModemsList[0].Name))
						return Ret_list;
					else
					{
						Ret_list = new string[_ModemsList.Length];
						for (int count = 0; count < _ModemsList.Length; count++)
							Ret_list[count] =_ModemsList[count].ComPortAttachedName;
					}
					return Ret_list;
				}
			}
		}
		public List<string> CompletePortsList
		{
			get
			{
				return _AllPortsFoundForTest;
			}
		}
		public _MODEM_DATA[] CompleteModemsList
		{
			get
			{
				return _AllModemsFoundForTest;
			}
		}



		/// <summary>
		/// Builds both the serial list and the virtual port array.
		/// </summary>
		private void QuerySystemPorts()
		{
			QuerySerialPorts();
			QueryVirtualPorts();
		}
		private void RemoveModemCommFromSerialList(string Port)
		{
			m_listSerialPorts.Remove(Port);
		}
		/// <summary>
		/// In test mode it always runs the combined PnP plus Win32_SerialPort query and writes no
		/// end banner. Otherwise it runs the routine named by CurrentPortsQueryMethod.
		/// </summary>
		private void QuerySerialPorts( bool IsTest = false)
		{
			Utilities.WriteLoggerFile("", "", 0, 0, "\t****************************************************************************" + Environment.NewLine +
																"\t***************   Ports Scan Start at (" + Utilities.curr_time_mili_resolution() + ")  ***************" + Environment.NewLine +
																"\t****************************************************************************", 0, _LogMe);
			
			if (IsTest)
				Query_Ports_PNP_AND_SERIAL();
			else
			{
				switch (CurrentPortsQueryMethod)
				{
					case "PQM_PNP":
						Query_Ports_PNP();
						break;
					case "PQM_PNP_WITH_OPEN_FILE":
						Query_Ports_PNP_WITH_OPEN_FILE();
						break;
					case "PQM_SERIAL":
						Query_Ports_SERIAL();
						break;
					case "PQM_SERIAL_WITH_OPEN_FILE":
						Query_Ports_SERIAL_WITH_OPEN_FILE();
						break;
					case "PQM_SERIAL_OBJ_LIST":
						Query_Ports_SERIAL_OBJ_LIST();
						break;
					case "PQM_SERIAL_OBJ_LIST_WITH_OPEN_FILE":
						Query_Ports_SERIAL_OBJ_LIST_WITH_OPEN_FILE();
						break;
					case "PQM_PNP_AND_SERIAL":
						Query_Ports_PNP_AND_SERIAL();
						break;
					case "PQM_PNP_AND_SERIAL_WITH_OPEN_FILE":
						Query_Ports_PNP_AND_SERIAL_WITH_OPEN_FILE();
						break;
					default:
						Query_Ports_PNP();
						break;
				}
				Utilities.WriteLoggerFile("", "", 0, 0, "\t****************************************************************************" + Environment.NewLine +
															"\t***************   Ports Scan ENDs at (" + Utilities.curr_time_mili_resolution() + ")  ***************" + Environment.NewLine +
															"\t****************************************************************************", 0, _LogMe);
			}
		}
		/// <summary>
		/// Matches devices served by the Ser2pl or Serial drivers, or whose name contains "(COM".
		/// Each name is reduced to its COM part, and devices without one are dropped.
		/// </summary>
		private void Query_Ports_PNP()
		{
			m_listSerialPorts.Clear();
			_AllPortsFoundForTest.Clear();
			QueryString = "SELECT * FROM Win32_PnPEntity WHERE Service = 'Ser2pl' or Service = 'Serial'  or Name like '%(COM%' ";
			Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Ports_PNP", 0, 0, "QueryString:" + QueryString, 0,_LogMe);
			foreach (ManagementObject _pnpDevice in _Searcher.Get())
			{
				string Port = GetComName(_pnpDevice["Name"].ToString());
				Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Ports_PNP", 0, 0, "Port found: " + Port, 0, _LogMe);
				if (!string.IsNullOrEmpty(Port))
				{
						Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Ports_PNP", 0, 0, "Add: " + Port, 0, _LogMe);
						_AllPortsFoundForTest.Add(Port);
				}
			}
			// m_listSerialPorts starts as an unfiltered copy. The WITH_OPEN_FILE variants and the
			// modem checks edit it afterwards.
			m_listSerialPorts.AddRange(_AllPortsFoundForTest);
		}
		private void Query_Ports_PNP_WITH_OPEN_FILE()
		{
			// Win32_PnPEntity   PNP+Open port
			Query_Ports_PNP();
			CheckPortStatusByAPI();

		}
		/// <summary>
		/// Same flow as Query_Ports_PNP but over Win32_SerialPort, which may miss ports the PnP
		/// query finds.
		/// </summary>
		private void Query_Ports_SERIAL()
		{
			_AllPortsFoundForTest.Clear();
			QueryString = "SELECT * FROM Win32_SerialPort";
			Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySerialPorts", 0, 0, "QueryString:" + QueryString, 0, _LogMe);
			foreach (ManagementObject _pnpDevice in _Searcher.Get())
			{
				string Port = GetComName(_pnpDevice["Name"].ToString());
				if (!string.IsNullOrEmpty(Port))
				{
					_AllPortsFoundForTest.Add(Port);
				}
			}
			m_listSerialPorts.Clear();
			m_listSerialPorts.AddRange(_AllPortsFoundForTest);


		}
		private void Query_Ports_SERIAL_WITH_OPEN_FILE()
		{
			// Win32_SerialPort   SERIAL+Open port
			Query_Ports_SERIAL();
			CheckPortStatusByAPI();

		}
		/// <summary>
		/// Takes names straight from SerialPort.GetPortNames without passing them through
		/// GetComName.
		/// </summary>
		private void Query_Ports_SERIAL_OBJ_LIST()
		{
			_AllPortsFoundForTest.Clear();
			m_listSerialPorts.Clear();
			string[] ports_names = SerialPort.GetPortNames();
			_AllPortsFoundForTest.AddRange(ports_names);
			m_listSerialPorts.AddRange(_AllPortsFoundForTest);
		}
		private void Query_Ports_SERIAL_OBJ_LIST_WITH_OPEN_FILE()
		{
			// SerialPort.GetPortNames()   SerialPort_ObjectList_Query+Open port
			Query_Ports_SERIAL_OBJ_LIST();
			CheckPortStatusByAPI();
		}
		/// <summary>
		/// Unions the PnP and Win32_SerialPort results. The longer list is kept in order, and names
		/// from the shorter list that are missing from it are appended. For example, PnP [COM1] and
		/// Serial [COM2, COM3] give [COM2, COM3, COM1]. On equal lengths the PnP list is the base.
		/// </summary>
		private void Query_Ports_PNP_AND_SERIAL()
		{

			int index=0;
			int inner_index = 0;
			string[] res = null;
			string[] res2 = null;
			string[] res_arr_copy_for_resize = null;
			string[] smaller_arr = null;
			bool exist = false;
			// Win32_PnPEntity+Win32_SerialPort without Open port
			Query_Ports_PNP();
			res = new string[m_listSerialPorts.Count];
			m_listSerialPorts.CopyTo(res);
			// Query_Ports_SERIAL clears and refills both lists, so the PnP result must be copied
			// into res first.
			Query_Ports_SERIAL();
			res2 = new string[m_listSerialPorts.Count];
			_AllPortsFoundForTest.CopyTo(res2);
			// Names are compared by exact string equality. Duplicates already inside the longer
			// list stay, and each name appended from the shorter list grows the array by one.
			res_arr_copy_for_resize = (res2.Length > res.Length) ? res2 : res;
			smaller_arr = (res2.Length > res.Length) ? res : res2;
			for (index = 0; index < smaller_arr.Length; index++)
			{
				exist = false;
				for (inner_index = 0; inner_index < res_arr_copy_for_resize.Length; inner_index++)
				{
					if (smaller_arr[index] == res_arr_copy_for_resize[inner_index])
					{
						exist = true;
						break;
					}
				}
				if (!exist)
				{
					Array.Resize(ref res_arr_copy_for_resize, res_arr_copy_for_resize.Length + 1);
					res_arr_copy_for_resize[res_arr_copy_for_resize.Length - 1] = smaller_arr[index];
				}
			}

			_AllPortsFoundForTest.Clear();
			_AllPortsFoundForTest.AddRange(res_arr_copy_for_resize);
			m_listSerialPorts.Clear();
			m_listSerialPorts.AddRange(_AllPortsFoundForTest);
		}
		private void Query_Ports_PNP_AND_SERIAL_WITH_OPEN_FILE()
		{
			// Win32_PnPEntity+Win32_SerialPort with Open port
			Query_Ports_PNP_AND_SERIAL();
			CheckPortStatusByAPI();
		}
		/// <summary>
		/// Diagnostic pass that logs which ports SerialPort.GetPortNames, the PnP query and the
		/// Win32_SerialPort query each add beyond what was already collected. It leaves the
		/// combined result in _AllPortsFoundForTest.
		/// </summary>
		private void QueryAllPortForTest()
		{
			try
			{
				bool Found = false;
				string PortsList=null;
				string[] listOfComPorts = SerialPort.GetPortNames();
					_AllPortsFoundForTest.Clear();
				foreach (string port in listOfComPorts)
				{
					string P = port;
					P = GetComName(P);
					_AllPortsFoundForTest.Add(P);
					if (!string.IsNullOrEmpty(PortsList))
						PortsList += ", ";
					PortsList += P;
				}
				Utilities.WriteLoggerFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, "Port received from SerialPort.GetPortNames: " + PortsList, 0, true);
				PortsList = "";
				QueryString = "SELECT * FROM Win32_PnPEntity WHERE Service = 'Ser2pl' or Service = 'Serial'  or Name like '%(COM%' ";
				Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySerialPorts", 0, 0, "QueryString:" + QueryString, 0, _LogMe);
				foreach (ManagementObject _pnpDevice in _Searcher.Get())
				{
					string Port = GetComName(_pnpDevice["Name"].ToString());
					Found = false;
					if (!string.IsNullOrEmpty(Port))
					{
						foreach (string p in _AllPortsFoundForTest)
						{
							// A name counts as already present when an existing entry contains it
							// as a substring, not only when the two are equal.
							if (p.Contains(Port))
							{
								Found = true;
								break;
							}
						}
						if (!Found)
						{
							_AllPortsFoundForTest.Add(Port);
							if (!string.IsNullOrEmpty(PortsList))
								PortsList += ", ";
							PortsList += Port;
						}
					}
				}
				if (!Found)
					PortsList = "All Ports received from query were found";
				Utilities.WriteLoggerFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, "Port received from  query: SELECT * FROM Win32_PnPEntity WHERE Service = 'Ser2pl' or Service = 'Serial'  or Name like '%(COM%' : " + PortsList, 0, true);
				PortsList = "";
				QueryString = "SELECT * FROM Win32_SerialPort";
				Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySerialPorts", 0, 0, "QueryString:" + QueryString, 0, _LogMe);
				foreach (ManagementObject _pnpDevice in _Searcher.Get())
				{
					string Port = GetComName(_pnpDevice["Name"].ToString());
					Found = false;
					if (!string.IsNullOrEmpty(Port))
					{
						foreach (string p in _AllPortsFoundForTest)
						{
							if (p.Contains(Port))
							{
								Found = true;
								break;
							}
						}
						if (!Found)
						{
							_AllPortsFoundForTest.Add(Port);
							if (!string.IsNullOrEmpty(PortsList))
								PortsList += ", ";
							PortsList += Port;
						}
					}
				}

				if (!Found)
					PortsList = "All Ports received from query were found";
				Utilities.WriteLoggerFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, "Port received from  query: SELECT * FROM Win32_SerialPort: " + PortsList, 0, true);


			}
			catch (Exception err)
			{
				Utilities.WriteErrorToFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, err.ToString());
			}
		}

		/// <summary>
		/// Uses a wider PnP filter, any DeviceID containing PORTS or any name with "(COM". It runs
		/// Get twice, once to size the array and once to fill it, and entries without a COM name
		/// stay empty strings.
		/// </summary>
		private void QueryVirtualPorts()
		{
			int index = 0;
			QueryString = "SELECT * FROM Win32_PnPEntity WHERE DeviceID like '%PORTS%' or Name like '%(COM%' ";

			_VirtualPorts = new string[_Searcher.Get().Count]; // faxes, scanners, virtual ports
			foreach (ManagementObject _pnpDevice in _Searcher.Get())
			{
				_VirtualPorts[index] = GetComName(_pnpDevice["Name"].ToString());
				index += 1;
			}
		}
		/// <summary>
		/// Returns true when the port can be opened exclusively for read and write and its handle
		/// can then be closed. The 0 share mode makes the open fail if another process already
		/// holds the port.
		/// </summary>
		private bool PortExist(string port_name)
		{
			// not None = Port exists - but can be used by whatever
			// None = Port doesn't exist - or the system cannot locate it
			IntPtr hPort;
			hPort = IntPtr.Zero;
			bool return_value = false;
			try
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "PortExist", 0, 0, "CreateFile for: " + port_name, 0, _LogMe);
				hPort = CreateFile(@"\\.\\" + port_name, unchecked((int)0xC0000000), 0, System.IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, System.IntPtr.Zero);
				Utilities.WriteLoggerFile("clsDevicesScanner", "PortExist", 0, 0, "CreateFile return: " + hPort.ToInt32().ToString(), 0, _LogMe);
				// CreateFile reports failure with INVALID_HANDLE_VALUE, which is -1 as a signed
				// pointer.
				if (hPort.ToInt32() == -1)
				{
					return_value = false;
				}
				else
				{
					return_value = true;
				}
			}
			catch (Exception err)
			{
				Utilities.WriteErrorToFile("clsDevicesScanner", "PortExist", 0, 0, "CreateFile Error: " + err.ToString());
			}
			Utilities.WriteLoggerFile("clsDevicesScanner", "PortExist", 0, 0, "CloseHandle for: " + port_name, 0, _LogMe);
			try
			{
				// After a successful open the result becomes whether CloseHandle succeeded, so a
				// port that cannot be released reports false.
				if (!(hPort.ToInt32() == -1))
				{
					return_value = CloseHandle(hPort);
					if (!return_value)
					{
						Utilities.WriteErrorToFile("clsDevicesScanner", "PortExist", 0, 0, "Unable to release handle");
					}
				}
			}
			catch (Exception err)
			{
				Utilities.WriteErrorToFile("clsDevicesScanner", "PortExist", 0, 0, "CloseHandle Error: " + err.ToString());
			}
			return return_value;
		}
		/// <summary>
		/// Rebuilds m_listSerialPorts from _AllPortsFoundForTest and logs each port. The port equal
		/// to _SkipPort, compared case-insensitively without a " (COMMUNICATOR)" suffix, is logged
		/// as skipped; for example, "com3 (Communicator)" matches "COM3".
		/// </summary>
		private void CheckPortStatusByAPI()
		{
			int index = 0;
			string PortsList = ",";
			m_listSerialPorts.Clear();
			foreach (string port in _AllPortsFoundForTest)
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "port found: " + port, 0, _LogMe);
				if (_SkipPort.ToUpper().Replace(" (COMMUNICATOR)", "") == port.ToUpper().Replace(" (COMMUNICATOR)", ""))
				{
					m_listSerialPorts.Add(port);
					Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "Add SKIPED port : " + port, 0, _LogMe);
				}
				else
				{
					Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "Check port : " + port + " status", 0, _LogMe);
					m_listSerialPorts.Add(port);
					Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "port : " + port + " Status is OK and added to list", 0, _LogMe);
				}

			}

		}

		/// <summary>
		/// Extracts the text between the last "(" and the last ")". For "Communications Port
		/// (COM1)", "(" is at 19 and ")" at 24, so Substring(20, 4) gives "COM1".
		/// </summary>
		private string GetComName(string full_name)
		{
			string res = full_name;
			// LastIndexOf returns -1 when a bracket is missing, so firstCharIndex becomes 0. A sum
			// below 3 therefore catches names with neither bracket.
			short firstCharIndex = System.Convert.ToInt16(res.LastIndexOf("(") + 1);
			short lastCharIndex = System.Convert.ToInt16(res.LastIndexOf(")"));
			// did not find the '(' or ')'
			if (firstCharIndex + lastCharIndex < 3)
			{
				// Without brackets, every digit after the first "COM" is collected. "COM12" gives
				// "COM12", and a name with no digits there gives just "COM".
				if (full_name.Contains("COM"))
				{
					string cur_digit = null;
					string rsult = null;
					int indexPoint = full_name.IndexOf("COM") + 3;
					for (int cnt = indexPoint; cnt < full_name.Length; cnt++)
					{
						cur_digit = full_name.Substring(cnt, 1);
						if (Simulate.IsNumeric(cur_digit))
						{
							rsult += cur_digit;
						}
					}
					res = "COM" + rsult;
					return res;
				}
				else
				{
					return String.Empty;
				}

			}
			else
			{
				// With brackets present, any text inside them is returned, whether or not it is a
				// COM name.
				res = res.Substring(firstCharIndex, lastCharIndex - firstCharIndex);
				return res;
			}
		}

		/// <summary>
		/// Test mode uses only the Win32_POTSModem query with no presence checks and no end banner.
		/// Otherwise it runs the routine named by CurrentModemQueryMethod.
		/// </summary>
		private void QueryAllModems(bool IsTest = false)
		{
			Utilities.WriteLoggerFile("", "", 0, 0, "\t****************************************************************************" + Environment.NewLine +
																"\t***************   Modem Scan Start at (" + Utilities.curr_time_mili_resolution() + ")  ***************" + Environment.NewLine +
																"\t****************************************************************************", 0, _LogMe);

			if (IsTest)
				Query_Modem_POTS();
			else
			{
				switch (CurrentModemQueryMethod)
				{
					case "MQM_PNP":
						Query_Modem_PNP();
						break;
					case "MQM_PNP_WITH_OPEN_FILE":
						Query_Modem_PNP_WITH_OPEN_FILE();
						break;
					case "MQM_PNP_WITH_AT_CMD":
						Query_Modem_PNP_WITH_AT_CMD();
						break;
					case "MQM_PNP_WITH_OPEN_FILE_AND_AT_CMD":
						Query_Modem_PNP_WITH_OPEN_FILE_AND_AT_CMD();
						break;
					case "MQM_POTS":
						Query_Modem_POTS();
						break;
					case "MQM_POTS_WITH_OPEN_FILE":
						Query_Modem_POTS_WITH_OPEN_FILE();
						break;
					case "MQM_POTS_WITH_AT_CMD":
						Query_Modem_POTS_WITH_AT_CMD();
						break;
					case "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD":
						Query_Modem_POTS_WITH_OPEN_FILE_AND_AT_CMD();
						break;
					case "MQM_PNP_AND_POTS":
						Query_Modem_PNP_AND_POTS();
						break;
					case "MQM_PNP_AND_POTS_WITH_OPEN_FILE":
						Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE();
						break;
					case "MQM_PNP_AND_POTS_WITH_AT_CMD":
						Query_Modem_PNP_AND_POTS_WITH_AT_CMD();
						break;
					case "MQM_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD":
						Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD();
						break;
					default:
						Query_Modem_PNP();
						break;
				}
				Utilities.WriteLoggerFile("", "", 0, 0, "\t****************************************************************************" + Environment.NewLine +
															"\t***************   Modem Scan ENDs at (" + Utilities.curr_time_mili_resolution() + ")  ***************" + Environment.NewLine +
															"\t****************************************************************************", 0, _LogMe);
			}
		}
		private void Query_Modem_POTS()
		{
			// Win32_POTSModem
			int index = 0;
			// The POTS query supplies AttachedTo, the COM port the modem uses, which
			// AddModemToList stores as ComPortAttachedName.
			QueryString = "SELECT * FROM Win32_POTSModem WHERE PNPDeviceID like '%MODEM%' or DeviceID LIKE '%Modem%' or Name LIKE '%Modem%'  or Caption LIKE '%Modem%' or DeviceType LIKE '%Modem%'";
			Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "QueryString:" + Environment.NewLine + "***************" + Environment.NewLine + QueryString + Environment.NewLine + "***************", 0, _LogMe);
			// Get runs once for the count and again to enumerate. Zero results set both modem
			// arrays to null, which makes the later presence checks return at once.
			if (_Searcher.Get().Count > 0)
			{
				index = 0;
				foreach (ManagementObject _pnpDevice in _Searcher.Get())
				{
					// worse case is that is returns the same item twice, but the assigned
					// .Port values will be identical.
					string port_founded="";
					// Starting index at 0 makes the first Array.Resize shrink or reuse
					// _AllModemsFoundForTest, so earlier results are overwritten. port_founded is
					// reset to "" each iteration, so AddModemToList filters no duplicates here.
					AddModemToList(_pnpDevice, ref _AllModemsFoundForTest, ref index,ref port_founded);
					Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "Modem found and add to list: " + _pnpDevice["Name"].ToString() + " Attached port: " + System.Convert.ToString(_pnpDevice["AttachedTo"]), 0, _LogMe);
				}
				// _ModemsList and _AllModemsFoundForTest now share one array. Edits made in place
				// by CheckModemPresentByATCommands show in both until one of them is reassigned.
				_ModemsList = _AllModemsFoundForTest;
				Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "Number of items found:" + _AllModemsFoundForTest.Length.ToString(), 0, _LogMe);
			}
			else
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "No items found!", 0, _LogMe);
				_AllModemsFoundForTest = null;
				_ModemsList=null;
			}
		}
		private void Query_Modem_POTS_WITH_OPEN_FILE()
		{
			// Win32_POTSModem  POTSModem_ObjectList_Query+Open port
			Query_Modem_POTS();
			CheckModemPresentByAPI();
		}
		private void Query_Modem_POTS_WITH_AT_CMD()
		{
			// Win32_POTSModem   POTSModem_ObjectList_Query+ModemAT_Command
			Query_Modem_POTS();
			CheckModemPresentByATCommands();
		}
		private void Query_Modem_POTS_WITH_OPEN_FILE_AND_AT_CMD()
		{
			// Win32_POTSModem   POTSModem_ObjectList_Query+Open port+ModemAT_Command
			Query_Modem_POTS_WITH_OPEN_FILE();
			CheckModemPresentByATCommands();
		}
		/// <summary>
		/// Takes modems from Win32_PnPEntity rows whose Service is Modem. Any property
		/// AddModemToList cannot read becomes an empty string, and the presence checks look up an
		/// empty port through GetModemAttachedPort.
		/// </summary>
		private void Query_Modem_PNP()
		{
			// Win32_PnPEntity
			int index = 0;
			QueryString = "SELECT * FROM Win32_PnPEntity WHERE Service = 'Modem'";
			Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "Me.QueryString:" + Environment.NewLine + "***************" + Environment.NewLine + QueryString + Environment.NewLine + "***************", 0, _LogMe);
			if (_Searcher.Get().Count > 0)
			{
				// worse case is that is returns the same item twice, but the assigned
				// .Port values will be identical.
				foreach (ManagementObject _pnpDevice in _Searcher.Get())
				{
					string port_founded = "";
					AddModemToList(_pnpDevice, ref _AllModemsFoundForTest, ref index, ref port_founded);
					Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "Modem found and add to list: " + _pnpDevice["Name"].ToString(), 0, _LogMe);
				}
				_ModemsList = _AllModemsFoundForTest;
				Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "Number of items found:" + _AllModemsFoundForTest.Length.ToString(), 0, _LogMe);
			}
			else
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "No items found!", 0, _LogMe);
				_AllModemsFoundForTest = null;
				_ModemsList = null;
			}
		}
		private void Query_Modem_PNP_WITH_OPEN_FILE()
		{
			// Win32_PnPEntity  PNPDevice_ObjectList_Query+Open port
			Query_Modem_PNP();
			CheckModemPresentByAPI();
		}
		private void Query_Modem_PNP_WITH_AT_CMD()
		{
			// Win32_PnPEntity   PNPDevice_ObjectList_Query+ModemAT_Command
			Query_Modem_PNP();
			CheckModemPresentByATCommands();
		}
		private void Query_Modem_PNP_WITH_OPEN_FILE_AND_AT_CMD()
		{
			// Win32_PnPEntity   Win32_PnPEntity+Open port+ModemAT_Command
			Query_Modem_PNP_WITH_OPEN_FILE();
			CheckModemPresentByATCommands();
		}
		/// <summary>
		/// Runs both modem queries and merges them by Name. A port known on only one side is copied
		/// to the other, and modems found by only one query are appended.
		/// </summary>
		private void Query_Modem_PNP_AND_POTS()
		{
			// Win32_PnPEntity+Win32_POTSModem
			int index = 0;
			int inner_index = 0;
			_MODEM_DATA[] itemsFound = null;
			_MODEM_DATA[] itemsFoundBy_POTSModem = null;
			_MODEM_DATA[] itemsFoundBy_PNPEntity = null;
			_MODEM_DATA[] res_arr_copy_for_resize = null;
			_MODEM_DATA[] smaller_arr = null;
			bool exist = false;
			Query_Modem_POTS();
			// The PnP query reuses _AllModemsFoundForTest, and Array.Resize to the same length
			// leaves that array in place. Without the clone, the POTS entries would be
			// overwritten.
			itemsFoundBy_POTSModem = (_AllModemsFoundForTest == null) ? null : (_MODEM_DATA[])_AllModemsFoundForTest.Clone();
			Query_Modem_PNP();
			itemsFoundBy_PNPEntity = _AllModemsFoundForTest;


			if (itemsFoundBy_POTSModem == null && itemsFoundBy_PNPEntity == null)
			{
				return;
			}
			// Query_Modem_PNP already set _ModemsList to its own results, so only
			// _AllModemsFoundForTest needs restoring.
			if (itemsFoundBy_POTSModem == null)
			{
				_AllModemsFoundForTest = itemsFoundBy_PNPEntity;
				return;
			}
			// Query_Modem_PNP nulled both arrays when it found nothing, so both are restored from
			// the POTS copy.
			if (itemsFoundBy_PNPEntity == null)
			{
				_AllModemsFoundForTest = itemsFoundBy_POTSModem;
				_ModemsList = _AllModemsFoundForTest;
				return;
			}

			res_arr_copy_for_resize = ((itemsFoundBy_POTSModem.Length > itemsFoundBy_PNPEntity.Length) ? itemsFoundBy_POTSModem : itemsFoundBy_PNPEntity);
			smaller_arr = ((itemsFoundBy_POTSModem.Length > itemsFoundBy_PNPEntity.Length) ? itemsFoundBy_PNPEntity : itemsFoundBy_POTSModem);
			for (index = 0; index < smaller_arr.Length; index++)
			{
				exist = false;
				for (inner_index = 0; inner_index < res_arr_copy_for_resize.Length; inner_index++)
				{
					// _MODEM_DATA is a struct, but array elements are assigned in place, so
					// filling a missing port here changes the stored entry.
					if (smaller_arr[index].Name == res_arr_copy_for_resize[inner_index].Name)
					{
						if (string.IsNullOrEmpty(smaller_arr[index].ComPortAttachedName) && !string.IsNullOrEmpty(res_arr_copy_for_resize[inner_index].ComPortAttachedName))
							smaller_arr[index].ComPortAttachedName = res_arr_copy_for_resize[inner_index].ComPortAttachedName;
						if (string.IsNullOrEmpty(res_arr_copy_for_resize[inner_index].ComPortAttachedName) && !string.IsNullOrEmpty(smaller_arr[index].ComPortAttachedName))
							res_arr_copy_for_resize[inner_index].ComPortAttachedName = smaller_arr[index].ComPortAttachedName;
						exist = true;
						break;
					}
				}
				if (!exist)
				{
					// Appending at the current length with an empty port_founded string adds the
					// unmatched modem unconditionally.
					int idx = res_arr_copy_for_resize.Length;
					string ports="";
					AddModemToList(smaller_arr[index], ref res_arr_copy_for_resize, ref idx, ref ports);
				}
			}
			_AllModemsFoundForTest = res_arr_copy_for_resize;
			_ModemsList = _AllModemsFoundForTest;
		}
		private void Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE()
		{
			// Win32_PnPEntity+Win32_POTSModem  PNPDevice_ObjectList_Query and POTSModem_ObjectList_Query+Open port
			Query_Modem_PNP_AND_POTS();
			CheckModemPresentByAPI();
		}
		private void Query_Modem_PNP_AND_POTS_WITH_AT_CMD()
		{
			// Win32_PnPEntity+Win32_POTSModem   PNPDevice_ObjectList_Query and POTSModem_ObjectList_Query+ModemAT_Command
			Query_Modem_PNP_AND_POTS();
			CheckModemPresentByATCommands();
		}
		private void Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD()
		{
			// Win32_PnPEntity+Win32_POTSModem   PNPDevice_ObjectList_Query+Open port and POTSModem_ObjectList_Query+Open port+ModemAT_Command
			Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE();
			CheckModemPresentByATCommands();
		}
		/// <summary>
		/// Rebuilds _ModemsList from _AllModemsFoundForTest. It keeps the skip-port modem when the
		/// selected transport is Modem, plus any modem whose port opens and returns a non-zero
		/// GetCommModemStatus. port_founded starts as "," so a later modem on an already-listed
		/// port is dropped.
		/// </summary>
		private void CheckModemPresentByAPI()
		{
			int index = 0;
			string port_founded = ",";
			if (_AllModemsFoundForTest == null)
			{
				return;
			}
			// The one-slot array is overwritten by the first AddModemToList call. If no modem
			// qualifies, the single entry with a null Name remains, and the list properties and
			// the AT check treat it as empty.
			_ModemsList = new _MODEM_DATA[1];
			try
			{
				foreach (_MODEM_DATA full_modem_data in _AllModemsFoundForTest)
				{
					// The foreach variable of a struct is read-only, so the copy is what allows
					// the port to be filled in. The fill changes only the copy, not
					// _AllModemsFoundForTest.
					_MODEM_DATA modem_data = full_modem_data;
					Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Modem found: " + full_modem_data.Name + " Attached port: " + full_modem_data.ComPortAttachedName, 0, _LogMe);
					if (string.IsNullOrEmpty(modem_data.ComPortAttachedName))
						modem_data.ComPortAttachedName = GetModemAttachedPort(modem_data);
					// The skip port is kept without ModemExist, because opening it with share mode
					// 0 would fail while another connection holds it.
					if (_SkipPort == modem_data.ComPortAttachedName && SelectedConnectionType == Utilities.TransportDevices.Modem)
					{
						AddModemToList(modem_data, ref _ModemsList, ref index, ref port_founded);
						Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Add SKIPED Modem : " + modem_data.Name + " Attached port: " + modem_data.ComPortAttachedName, 0, _LogMe);
					}
					else
					{
						Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Check if Modem : " + modem_data.Name + " Attached port: " + modem_data.ComPortAttachedName + " In Alive!!", 0, _LogMe);
						if (ModemExist(modem_data.ComPortAttachedName,modem_data.IsInternal))
						{
							AddModemToList(modem_data, ref _ModemsList, ref index, ref port_founded);
							Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Modem : " + full_modem_data.Name + " Is Alive and added to list", 0, _LogMe);
							// Removes the modem's port from the serial list only while a transport
							// connection or port is active.
							if (m_listSerialPorts.Contains(full_modem_data.ComPortAttachedName) && (m_intTransportConnectionStatus || m_boolTransportPortIsOpen))
								m_listSerialPorts.Remove(full_modem_data.ComPortAttachedName);
						}
					}
				}
			}
			catch (Exception err)
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, err.ToString(), 0, false);
			}
		}

		/// <summary>
		/// Filters _ModemsList down to modems that answer an AT command, skipping entries with a
		/// null Name. The result is null when none pass, which ModemsList then reports as null.
		/// </summary>
		private void CheckModemPresentByATCommands()
		{
			int index = 0;
			int i = 0;
			// Array.Resize on a null array creates a new one, so tmp grows one element per
			// accepted modem starting from null.
			_MODEM_DATA[] tmp = null;
			if (_ModemsList == null)
			{
				return;
			}
			i = 0;
			for (index = 0; index < _ModemsList.Length; index++)
			{
				if (_ModemsList[index].Name != null)
				{
					if (string.IsNullOrEmpty(_ModemsList[index].ComPortAttachedName))
						_ModemsList[index].ComPortAttachedName = GetModemAttachedPort(_ModemsList[index]);
					Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByATCommands", 0, 0, "Check Modem: " + _ModemsList[index].Name + " (port: " + _ModemsList[index].ComPortAttachedName + ") Is EXIST (chaecked by AT command)!!", 0, _LogMe);
					// This acceptance without testing needs all three conditions: a matching port,
					// an active connection or open port, and Modem as the selected transport.
					if (_SkipPort == _ModemsList[index].ComPortAttachedName && (m_intTransportConnectionStatus || m_boolTransportPortIsOpen) && SelectedConnectionType == Utilities.TransportDevices.Modem)
					{
						Array.Resize(ref tmp, i + 1);
						tmp[i] = _ModemsList[index];
						i++;
						if (m_listSerialPorts.Contains(_ModemsList[index].ComPortAttachedName))
							m_listSerialPorts.Remove(_ModemsList[index].ComPortAttachedName);
					}
					else
					{
						// Otherwise the port is opened and probed. A modem that answers also has
						// its port removed from the serial list, whatever the connection state.
						if (CheckModemPresentBySerialComm(_ModemsList[index].ComPortAttachedName))
						{
							Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByATCommands", 0, 0, "Modem : " + _ModemsList[index].Name + " (port: " + _ModemsList[index].ComPortAttachedName + ") EXIST (chaecked by AT command)!!", 0, _LogMe);
							Array.Resize(ref tmp, i + 1);
							tmp[i] = _ModemsList[index];
							i++;
							if (m_listSerialPorts.Contains(_ModemsList[index].ComPortAttachedName))
								m_listSerialPorts.Remove(_ModemsList[index].ComPortAttachedName);
						}
						else
							Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByATCommands", 0, 0, "Modem : " + _ModemsList[index].Name + " (port: " + _ModemsList[index].ComPortAttachedName + ") DO NOT EXIST (chaecked by AT command)!!", 0, _LogMe);
					}
				}
			}
			_ModemsList = tmp;
		}
		/// <summary>
		/// Opens the port at 9600 baud, 8 data bits and one stop bit, with no handshake, sends
		/// "AT", and reports whether any recognised result code came back. The port is closed on
		/// every path after a successful open.
		/// </summary>
		private bool CheckModemPresentBySerialComm(string port_name)
		{
			bool ModemConnected = true;
			m_objSerialComm.StopBits = StopBits.One;
			m_objSerialComm.DataBits = 8;
			// must be read on each byte
			m_objSerialComm.ReceivedBytesThreshold = 1;
			// A DataReceived threshold of 1 raises the event for every incoming byte, so short
			// replies such as "OK" are not held back.
			m_objSerialComm.WriteTimeout = 300;
			m_objSerialComm.DtrEnable = true;
			m_objSerialComm.Handshake = Handshake.None;
			m_objSerialComm.RtsEnable = false;//<-- set later set -- modem on and not use hardware
			m_objSerialComm.BaudRate = 9600;
			m_objSerialComm.PortName = port_name;
			try
			{
				Utilities.WriteLoggerFile("PortComm", "test_modem_connection NEW", 0, 0, "Test if Modem is connected and in Online status", 0, true, true);
				//Set the BUYSY3 flag to false for GetCommModemStatus
				m_objSerialComm.RtsEnable = false;
				//Lets see if we can get the modem port
				Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "Try to OpenPort in rate of 9600 (PortName:" + m_objSerialComm.PortName + ")", 0, true, true);
				try
				{
					// An open failure, for example because the port is in use, sets ModemConnected
					// to false, and the check below returns before anything is written.
					m_objSerialComm.Open();
				}
				catch (Exception err) // port open fail
				{
					ModemConnected = false;
					Utilities.WriteErrorToFile("PortComm", "test_modem_connection", 0, 0, "FAILED to OpenPort in rate of 9600 (PortName:" + m_objSerialComm.PortName + ")" + Environment.NewLine + err.ToString(),0, true);
				}

				// port is open
				if (!ModemConnected)
					return false;
				m_objSerialComm.DtrEnable = true;
				// Gives the modem 100 ms after DTR is raised before the command is sent.
				System.Threading.Thread.Sleep(100);

				// test Modem connection
				ModemConnected = false;
				string strCommandTosend = "AT";
				Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "Send " + strCommandTosend + " command to modem (PortName:" + m_objSerialComm.PortName + ")", 0, true, true);
				if (WriteCommandToModem(strCommandTosend))
				{
					ModemConnected = true;
					Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "Received response from modem (PortName:" + m_objSerialComm.PortName + ")", 0, true, true);
				}
				else
					Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "NO response received from modem (PortName:" + m_objSerialComm.PortName + ")", 0, true, true);

				m_objSerialComm.Close();
				return ModemConnected;
			}
			catch (Exception err)
			{
				Utilities.WriteErrorToFile("PortComm", "test_modem_connection", 0, 0, err.ToString(),0,false);
				if (m_objSerialComm.IsOpen)
					m_objSerialComm.Close();
				return false;
			}
		}
		/// <summary>
		/// Clears the reply buffer, creates a fresh event, writes the command plus a newline, and
		/// blocks until m_objSerialComm_DataReceived signals a recognised reply or
		/// m_intTimeoutWaitForModemResponse ms pass.
		/// </summary>
		private bool WriteCommandToModem(string cmd)
		{
			bool Res = false;
			bool _entRejectSameCmd = false;
			try
			{
				m_strModemReadBuffer = "";
				// The event must exist before Write, so that a reply arriving straight away sets
				// this event and not the previous one.
				m_objMre = new System.Threading.ManualResetEvent(false);
				Utilities.WriteLoggerFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "Send Modem At Command: " + cmd + ", comm port: " + m_objSerialComm.PortName, 0, _entRejectSameCmd, true);
				m_objSerialComm.Write(cmd + Environment.NewLine);
				Res = m_objMre.WaitOne(m_intTimeoutWaitForModemResponse, false);
				if (Res == false)
				{
					Utilities.WriteErrorToFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "Timeout (" + m_intTimeoutWaitForModemResponse + "ms) Waiting for modem to response to Command: " + cmd + ", comm port: " + m_objSerialComm.PortName);
					// The event is closed only on timeout. A handler that fires late still finds
					// the field non-null and calls Set, which throws into its own catch.
					m_objMre.Close();
				}
				Utilities.WriteLoggerFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "Modem At Command return result: " + Res.ToString(), 0, _entRejectSameCmd, true);
				return Res;
			}
			catch (Exception err)
			{
				Utilities.WriteErrorToFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "ERROR ON COMMAND: " + cmd + " --> \t" + err.ToString(), 0, true);
				return false;
			}
		}

		/// <summary>
		/// Runs on the SerialPort's event thread. It appends whatever is buffered, and once the
		/// joined text holds a result code it clears the buffer and releases the waiting
		/// WriteCommandToModem.
		/// </summary>
		private void m_objSerialComm_DataReceived(object sender, SerialDataReceivedEventArgs e)
		{
			string ReadStr  = "";
			try
			{
				string inStr  = "";
				string RetStr   = "";
				inStr = m_objSerialComm.ReadExisting();
				Utilities.WriteLoggerFile("clsDeviceScanner", "SerialCommForTest_DataReceived", 0, 0, "Modem response: " + inStr, 0, true, true);
				m_strModemReadBuffer += inStr;
				ReadStr  = m_strModemReadBuffer;
				// The full joined buffer is tested, not just this chunk, so a code split across
				// two events, such as "O" then "K\r\n", is still recognised.
				if (modem_respond(ReadStr , ref RetStr))
				{
					ReadStr  = RetStr;
					m_strModemReadBuffer = "";
					if (m_objMre != null)
						m_objMre.Set();
				}

			}
			catch (Exception err)
			{
				Utilities.WriteErrorToFile("clsDeviceScanner", "HandleSerialObjForTest_DataReceiveEvent", 0, 0, "Error: " + err.ToString());
			}
		}

		/// <summary>
		/// Returns true when the text contains any final result code, checked in a fixed order, and
		/// stores that code in return_str. For "OK" return_str is left unchanged. For "AT\r\r\nNO
		/// CARRIER\r\n" it returns true with "NO CARRIER".
		/// </summary>
		private bool modem_respond(string str, ref string return_str)
		{
			bool modem_rsp = false;
			// IndexOf returns -1 when the text is missing, so adding 1 and testing for a value
			// above 0 means "found anywhere".
			if ((str.IndexOf("OK") + 1) > 0)
			{
				modem_rsp = true;
			}
			else if ((str.IndexOf("ERROR") + 1) > 0)
			{
				return_str = "ERROR";
				modem_rsp = true;
			}
			else if ((str.IndexOf("BUSY") + 1) > 0)
			{
				return_str = "BUSY";
				modem_rsp = true;
			}
			else if ((str.IndexOf("NO DIAL") + 1) > 0)
			{
				return_str = "NO DIAL TONE";
				modem_rsp = true;
			}
			else if ((str.IndexOf("NO CARRIER") + 1) > 0)
			{
				return_str = "NO CARRIER";
				modem_rsp = true;
			}
			else if ((str.IndexOf("NO ANSWER") + 1) > 0)
			{
				return_str = "NO ANSWER";
				modem_rsp = true;
			}
			else if ((str.IndexOf("CONNECT") + 1) > 0)
			{
				return_str = "CONNECT";
				modem_rsp = true;
			}
			else
			{
				modem_rsp = false;
			}
			return modem_rsp;
		}

		/// <summary>
		/// Appends a modem to list at index, growing it by one, from either a WMI ManagementObject
		/// or an existing _MODEM_DATA. An entry is skipped when its port already appears in the
		/// comma-delimited port_founded string. On an add both index and port_founded advance.
		/// </summary>
		private void AddModemToList(object modem_data, ref _MODEM_DATA[] list, ref int index, ref string port_founded)
		{// add the modem to the list

			if (modem_data.GetType().Name == "ManagementObject")
			{
				ManagementObject _pnpDevice = (ManagementObject)modem_data;
				string attached_to = "";
				string device_type = "";
				try
				{
					// A missing or null AttachedTo or DeviceType throws, and that is turned into
					// an empty string. As a result, modems from queries without those properties
					// get an empty port and count as not internal.
					attached_to = _pnpDevice["AttachedTo"].ToString();
				}
				catch (Exception)
				{
					attached_to = "";
				}
				try
				{
					device_type = _pnpDevice["DeviceType"].ToString();
				}
				catch (Exception)
				{
					device_type = "";
				}
				// Matching ",COM3," against a string such as ",COM1,COM3," avoids partial hits, so
				// COM1 does not match inside ",COM12,". With port_founded "" the first entry is
				// always added.
				if (!port_founded.Contains("," + attached_to + ","))
				{
					port_founded = port_founded + attached_to + ",";
					Array.Resize(ref list, index + 1);
					list[index] = new _MODEM_DATA();
					list[index].Name = _pnpDevice["Name"].ToString();
					list[index].PNPDeviceID = _pnpDevice["PNPDeviceID"].ToString();
					list[index].DeviceID = _pnpDevice["DeviceID"].ToString();
					list[index].ComPortAttachedName = attached_to;
					list[index].IsInternal = CheckIfModemIsInternal(device_type, _pnpDevice["DeviceID"].ToString(), _pnpDevice["PNPDeviceID"].ToString());
					Utilities.WriteLoggerFile("clsDevicesScanner", "AddModemToList", 0, 0, _pnpDevice["Name"].ToString() + "  Is Internal=" + list[index].IsInternal.ToString(), 0, _LogMe);
					index += 1;
				}
			}
			else if (modem_data.GetType().Name == "_MODEM_DATA")
			{
				// Used by the merge and the presence checks to copy a modem that is already known,
				// keeping its IsInternal value instead of working it out again.
				_MODEM_DATA _pnpDevice = (_MODEM_DATA)modem_data;
				// worse case is that is returns the same item twice, but the assigned
				// .Port values will be identical.
				if (!port_founded.Contains("," + _pnpDevice.ComPortAttachedName + ","))
				{
					port_founded = port_founded + _pnpDevice.ComPortAttachedName + ",";
					Array.Resize(ref list, index + 1);
					list[index] = new _MODEM_DATA();
					list[index].Name = _pnpDevice.Name;
					list[index].PNPDeviceID = _pnpDevice.PNPDeviceID;
					list[index].DeviceID = _pnpDevice.DeviceID;
					list[index].ComPortAttachedName = _pnpDevice.ComPortAttachedName;
					list[index].IsInternal = _pnpDevice.IsInternal;
					Utilities.WriteLoggerFile("clsDevicesScanner", "AddModemToList", 0, 0, _pnpDevice.Name + "  Is Interanl=" + _pnpDevice.IsInternal.ToString(), 0, _LogMe);
					index += 1;
				}
			}
			
		}

		/// <summary>
		/// A modem is internal only when DeviceType contains "Internal Modem" and DeviceID or
		/// PNPDeviceID contains "PCI". A null DeviceType is treated as "Internal Modem", so the PCI
		/// test alone decides.
		/// </summary>
		private bool CheckIfModemIsInternal(string DeviceType, string DeviceID, string PNPDeviceID)
		{
			if (DeviceType == null)
				DeviceType = "Internal Modem";
			if (DeviceID == null)
				DeviceID = "";
			if (PNPDeviceID == null)
				PNPDeviceID = "";
			//Pinnacle Systems Surf USB 2.0 TMS DTV: DeviceType=External Modem
			if (DeviceType.Contains("Internal Modem") && (DeviceID.Contains("PCI") | PNPDeviceID.Contains("PCI")))
				return true;
			 else 
				return false;
		}
		/// <summary>
		/// Opens the port exclusively and asks GetCommModemStatus for its modem-control lines. It
		/// returns true only when the call succeeds with a non-zero status and the handle is
		/// released afterwards.
		/// </summary>
		private bool ModemExist(string port_name,bool IsInternal)
		{
			IntPtr hPort;
			hPort = IntPtr.Zero;
			bool return_value = false;
			int ModemStatus = 0;
			try
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "CreateFile for: " + port_name, 0, _LogMe);
				hPort = CreateFile(@"\\.\\" + port_name, unchecked((int)0xC0000000), 0, System.IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, System.IntPtr.Zero);
				Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "CreateFile return: " + hPort.ToInt32().ToString(), 0, _LogMe);
				//INVALID_HANDLE_VALUE = -1
				if (hPort.ToInt32() ==  - 1)
				{
					return_value = false;
				}
				else
				{
					// The handle is narrowed to int to match the declared import. The call returns
					// non-zero on success, and a zero status word means no control line is raised.
					if (GetCommModemStatus((int)hPort, ref ModemStatus) != 0 && ModemStatus != 0)
					{
						Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "Modem Status is OK (returned data:" + ModemStatus.ToString() + ")", 0, _LogMe);
						return_value = true;
					}
					else
					{
						Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "Modem Status is   N O T   OK (returned data:" + ModemStatus.ToString() + ")", 0, _LogMe);
						return_value = false;
					}
				}
			}
			catch (Exception err)
			{
				return_value = false;
				Utilities.WriteErrorToFile("clsDevicesScanner", "ModemExist", 0, 0,"On CreateFile: " + err.ToString());
			}
			try
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "CloseHandle for: " + port_name, 0, _LogMe);
				// A failed CloseHandle turns an otherwise good result into false.
				if (!(hPort.ToInt32() == -1))
				{
					if (!CloseHandle(hPort))
						{
							Utilities.WriteErrorToFile("clsDevicesScanner", "ModemExist", 0, 0, "Unable to release handle");
							return_value = false;
						}
				}
			}
			catch (Exception err)
			{
				return_value = false;
				Utilities.WriteErrorToFile("clsDevicesScanner", "ModemExist", 0, 0, "On CloseHandle: " + err.ToString());
			}

			return return_value;
		}
		/// <summary>
		/// Looks up Win32_POTSModem by partial PNPDeviceID, DeviceID or Name and returns AttachedTo
		/// from the first match. It returns "" when nothing matches or an exception occurs,
		/// including a null field in modem_data.
		/// </summary>
		private string GetModemAttachedPort(_MODEM_DATA modem_data)
		{
			string port_name=null;
			try
			{
				// In a WQL string literal, backslash is the escape character, so each backslash is
				// doubled and each single quote is escaped before the value is embedded.
				QueryString = "SELECT * FROM Win32_POTSModem WHERE PNPDeviceID like '%" + modem_data.PNPDeviceID.Replace(@"\", @"\\").Replace("'", @"\'") + "%' or DeviceID LIKE '%" + modem_data.DeviceID.Replace(@"\", @"\\").Replace("'", @"\'") + "%' or Name LIKE '%" + modem_data.Name.Replace(@"\", @"\\").Replace("'", @"\'") + "%'";
				Utilities.WriteLoggerFile("clsDevicesScanner", "GetModemAttachedPort", 0, 0, "QueryString:" + Environment.NewLine + "***************" + Environment.NewLine + QueryString + Environment.NewLine + "***************", 0, _LogMe);
				foreach (ManagementObject _pnpDevice in _Searcher.Get())
				{
					port_name = _pnpDevice["AttachedTo"].ToString();
					Utilities.WriteLoggerFile("clsDevicesScanner", "GetModemAttachedPort", 0, 0, "Attached Port found:" + port_name, 0, _LogMe);
					return port_name;
				}
				return "";
			}
			catch (Exception err)
			{
				Utilities.WriteLoggerFile("clsDevicesScanner", "GetModemAttachedPort", 0, 0, err.ToString(), 0, false);
			}
			return "";
		}

		/// <summary>
		/// Public scan entry point. Test mode runs the combined port query or the POTS-only modem
		/// query right away, and Both does nothing in test mode. Otherwise the scan runs only when
		/// more than 30000 ms have passed since _LastScanTime.
		/// </summary>
		public void QuerySystemPortsAndModem(_MODEMS_PORTS_SCAN Modem_Port_Scan = _MODEMS_PORTS_SCAN.Both, string skip_open_port = "", bool IsTest=false)
		{
			if (IsTest)
			{
				if (Modem_Port_Scan == _MODEMS_PORTS_SCAN.Port)
					Query_Ports_PNP_AND_SERIAL();
				if (Modem_Port_Scan == _MODEMS_PORTS_SCAN.Modem)
					QueryAllModems(IsTest);
			}
			else
			{
				if (Utilities.curr_time_in_mili() - _LastScanTime > 30000) //Updated scan every 30 seconds
				{
					_SkipPort = skip_open_port;
					Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySystemPortsAndModem", 0, 0, "Me._SkipPort:" + _SkipPort, 0, _LogMe);
					Utilities.WriteLoggerFile("", "", 0, 0, Environment.NewLine + "\t@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@" + Environment.NewLine +
																		"\t@@@@@@@@@@@@@@@   Ports & Modem Scan Start at (" + Utilities.curr_time_mili_resolution() + ")  @@@@@@@@@@@@@@@" + Environment.NewLine +
																	"\t@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@", 0, _LogMe);
					// For Both, ports are scanned first, because the modem checks then remove
					// modem-owned ports from the fresh m_listSerialPorts.
					switch (Modem_Port_Scan)
					{
						case _MODEMS_PORTS_SCAN.Both:
							Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySystemPortsAndModem", 0, 0, "QuerySerialPorts", 0, _LogMe);
							QuerySerialPorts();
							Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySystemPortsAndModem", 0, 0, "QueryAllModems", 0, _LogMe);
							QueryAllModems();
							break;
						case _MODEMS_PORTS_SCAN.Modem:
							// Single-kind scans clear the serial list first, so SystemSerialPorts
							// is null after a modem-only scan.
							m_listSerialPorts.Clear();
							QueryAllModems();
							break;
						case _MODEMS_PORTS_SCAN.Port:
							m_listSerialPorts.Clear();
							QuerySerialPorts();
							break;
					}
					// The timestamp is taken after the scan, so the 30-second window counts from
					// when the scan finishes.
					_LastScanTime = Utilities.curr_time_in_mili();

					Utilities.WriteLoggerFile("", "", 0, 0, Environment.NewLine + "\t@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@" + Environment.NewLine +
																		"\t@@@@@@@@@@@@@@@   Ports & Modem Scan Start at (" + Utilities.curr_time_mili_resolution() + ")  @@@@@@@@@@@@@@@" + Environment.NewLine +
																	"\t@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@", 0, _LogMe);
				}
			}
		}
		/// <summary>
		/// Normalises the name first: "com4 (communicator)" becomes "COM4 (COMMUNICATOR)" and then
		/// "COM4", which is what PortExist opens.
		/// </summary>
		public bool TestPort(string port_name)
		{
			return PortExist(port_name.ToUpper().Replace(" (COMMUNICATOR)", ""));
		}
		/// <summary>
		/// Describes one modem. ComPortAttachedName may be empty until GetModemAttachedPort fills
		/// it, and IsInternal comes from CheckIfModemIsInternal.
		/// </summary>
		public struct _MODEM_DATA
		{
			public string PNPDeviceID;
			public string DeviceID;
			public string Name;
			public bool IsInternal;
			public string ComPortAttachedName;
		}

	}
}
