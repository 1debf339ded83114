' Finds the COM ports and modems on a Windows machine and can confirm each one, either by opening
' the device through kernel32 or by sending an AT command. Outside test mode,
' QuerySystemPortsAndModem is the public entry point and runs at most once every 30 seconds. It
' runs the port scan, the modem scan or both, and each scan is picked by a method-name string that
' selects one WMI or SerialPort.GetPortNames query plus optional checks. All WMI queries share the
' single _Searcher, so each query overwrites the previous query text and they must run one after
' another. Results stay in class fields: unfiltered lists in _AllPortsFoundForTest and
' _AllModemsFoundForTest, filtered ones in m_listSerialPorts and _ModemsList, and the properties
' read them back. The caller's skip port is kept in the results without being opened or probed.
Imports System.IO.Ports

Public Class clsDeviceScanner

#Region "Members, Structures, Functions & Import from DLL (KERNEL32.DLL)"

#Region "DCB Structures"
    ''' <summary>
    ''' Mirrors the Win32 COMMTIMEOUTS layout field for field, because GetCommTimeouts and
    ''' SetCommTimeouts marshal it by reference; reordering or resizing a field would shift every
    ''' value after it.
    ''' </summary>
    Public Structure COMMTIMEOUTS
        Dim ReadIntervalTimeout As Int32
        Dim ReadTotalTimeoutMultiplier As Int32
        Dim ReadTotalTimeoutConstant As Int32
        Dim WriteTotalTimeoutMultiplier As Int32
        Dim WriteTotalTimeoutConstant As Int32
    End Structure

    ''' <summary>
    ''' Mirrors the Win32 DCB layout for GetCommState and SetCommState, so field order and sizes
    ''' must match the native structure exactly. DWORD and WORD fields are held in signed types, so
    ''' an unsigned value above the signed maximum reads back as negative.
    ''' </summary>
    Public Structure DCB

        Dim DCBlength As Integer 'DWORD (32-bit unsigned integer)	
        Dim BaudRate As Integer 'DWORD (32-bit unsigned integer)	
        ''' <summary>
        ''' Holds all the DCB flag bits packed into one 32-bit field, so individual flags must be
        ''' set or read with bit masks.
        ''' </summary>
        Dim fBitFields As Integer 'DWORD (32-bit unsigned integer)
        Dim wReserved As Short 'WORD (16-bit unsigned integer)	
        Dim XonLim As Short 'WORD (16-bit unsigned integer)	
        Dim XoffLim As Short 'WORD (16-bit unsigned integer)	
        Dim ByteSize As Byte 'BYTE (8-bit unsigned integer)  8
        Dim Parity As Byte 'BYTE (8-bit unsigned integer)  0
        Dim StopBits As Byte 'BYTE (8-bit unsigned integer)
        Dim XonChar As Byte 'char
        Dim XoffChar As Byte 'char
        Dim ErrorChar As Byte 'char
        Dim EofChar As Byte 'char
        Dim EvtChar As Byte 'char
        Dim wReserved1 As Short 'WORD (16-bit unsigned integer) 

    End Structure
#End Region

#Region "Dll functions import"

#Region "Kernel32.dll"
    ''' <summary>
    ''' With Declare Auto the runtime binds to the ANSI or Unicode export of CreateFile. A failed
    ''' open returns the invalid handle value, which PortExist and ModemExist test as -1.
    ''' </summary>
    Public Declare Auto Function CreateFile Lib "kernel32.dll" Alias "CreateFile" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr
    Public Declare Auto Function GetCommState Lib "kernel32.dll" (ByVal nCid As IntPtr, ByRef lpDCB As DCB) As Boolean
    ''' <summary>
    ''' Returns nonzero on success and fills lpModemStat with line-state bits; ModemExist tests them
    ''' against MS_CTS_ON and MS_DSR_ON.
    ''' </summary>
    Public Declare Function GetCommModemStatus Lib "kernel32" (ByVal hFile As Integer, ByRef lpModemStat As Integer) As Integer
    Public Declare Auto Function SetCommState Lib "kernel32.dll" (ByVal nCid As IntPtr, ByRef lpDCB As DCB) As Boolean
    Public Declare Auto Function GetCommTimeouts Lib "kernel32.dll" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Public Declare Auto Function SetCommTimeouts Lib "kernel32.dll" (ByVal hFile As IntPtr, ByRef lpCommTimeouts As COMMTIMEOUTS) As Boolean
    Public Declare Auto Function WriteFile Lib "kernel32.dll" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    Public Declare Auto Function ReadFile Lib "kernel32.dll" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Boolean
    Public Declare Auto Function CloseHandle Lib "kernel32.dll" (ByVal hObject As IntPtr) As Boolean
#End Region

#End Region


    ''' <summary>
    ''' One modem record built from a WMI object or copied from another record. ComPortAttachedName
    ''' holds the WMI AttachedTo value and stays empty until a port is known. A single record whose
    ''' Name is empty or Nothing is what ModemsList and ModemsPortsList treat as "no modems".
    ''' </summary>
    Structure _MODEM_DATA 'This struct contains information of port and modem information as found by queries to system (WMI + tests)
        'Basic Information
        Dim PNPDeviceID As String
        Dim DeviceID As String
        Dim Name As String
        Dim IsInternal As Boolean
        Dim ComPortAttachedName As String
    End Structure


    ''' <summary>
    ''' Passed to QuerySystemPortsAndModem to choose the modem scan, the port scan or both.
    ''' </summary>
    Public Enum _MODEMS_PORTS_SCAN
        Modem = 0
        Port = 1
        Both = 2
    End Enum

#Region "Varaibles & Constans"
    ''' <summary>
    ''' Return values of PortExist, named for readability.
    ''' </summary>
    Private Const CONNECTED As Boolean = True
    Private Const DISCONNECTED As Boolean = False
    ''' <summary>
    ''' Standard Win32 access and open flags for CreateFile. The two GENERIC flags are OR'ed
    ''' together to ask for read and write access to an existing device.
    ''' </summary>
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const OPEN_EXISTING As Integer = 3
    Public Const FILE_ATTRIBUTE_NORMAL As Integer = &H80
    Public Const NOPARITY As Integer = 0
    Public Const ONESTOPBIT As Integer = 0
    ''' <summary>
    ''' Line-state bits returned by GetCommModemStatus. ModemExist needs both bits set before it
    ''' counts a modem as present.
    ''' </summary>
    Public Const MS_CTS_ON As Integer = &H10
    Public Const MS_DSR_ON As Integer = &H20




    ''' <summary>
    ''' Names matched by the Select Case in QueryAllModems. Each name combines a source (POTS, PNP
    ''' or both) with optional open-file and AT-command checks, in that order. Any other string
    ''' falls back to Query_Modem_PNP.
    ''' </summary>
    Private _MODEM_QUERY_METHODS()   As String = {"MQM_POTS",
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
                                                "MQM_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD"}
    ''' <summary>
    ''' Names matched by the Select Case in QuerySerialPorts. Each name combines a source (PNP,
    ''' SERIAL, GetPortNames list, or PNP and SERIAL merged) with an optional open-file check. Any
    ''' other string falls back to Query_Ports_PNP.
    ''' </summary>
    Private _PORTS_QUERY_METHODS()  As String = {"PQM_PNP",
                                                 "PQM_PNP_WITH_OPEN_FILE",
                                                 "PQM_SERIAL",
                                                 "PQM_SERIAL_WITH_OPEN_FILE",
                                                 "PQM_SERIAL_OBJ_LIST",
                                                 "PQM_SERIAL_OBJ_LIST_WITH_OPEN_FILE",
                                                 "PQM_PNP_AND_SERIAL",
                                                 "PQM_PNP_AND_SERIAL_WITH_OPEN_FILE"}

    Private _WMIobj As Management.ManagementClass
    ''' <summary>
    ''' The single WMI searcher reused by every query. The QueryString property overwrites its query
    ''' text, so a result set must be fully read before the next query is set.
    ''' </summary>
    Private _Searcher As New Management.ManagementObjectSearcher
    Private _WMIqueryString As String
    Private _WMIClass As String
    ''' <summary>
    ''' The filtered port list exposed by SystemSerialPorts and PortsList. The modem checks remove
    ''' ports that belong to live modems from it.
    ''' </summary>
    Private m_listSerialPorts As New List(Of String)
    ''' <summary>
    ''' Filled by QueryVirtualPorts. A one-element array holding "" means none were found.
    ''' </summary>
    Private _VirtualPorts()  As String
    Private _VirtualModem() As _MODEM_DATA
    Private _ModemsList() As _MODEM_DATA
    ''' <summary>
    ''' Rebuilt by PortsList on every read and returned by it.
    ''' </summary>
    Private _TotalPorts() As String
    ''' <summary>
    ''' Port the caller reports as already in use, set by QuerySystemPortsAndModem. Port and modem
    ''' checks keep a matching entry without opening it.
    ''' </summary>
    Private _SkipPort As String
    Private _LogMe As Boolean = False
    ''' <summary>
    ''' Every port the last query returned, before any open-file filtering. CompletePortsList hands
    ''' out this same List object, so callers see later scans change it.
    ''' </summary>
    Private _AllPortsFoundForTest As New List(Of String)
    ''' <summary>
    ''' Every modem the last query returned, before the presence checks. It is Nothing after a query
    ''' that found no modems.
    ''' </summary>
    Private _AllModemsFoundForTest() As _MODEM_DATA

    ''' <summary>
    ''' A Boolean despite its prefix. Together with m_boolTransportPortIsOpen it decides when the AT
    ''' check keeps the skip-port modem untested, and when CheckModemPresentByAPI takes a live
    ''' modem's port out of the serial list.
    ''' </summary>
    Private m_intTransportConnectionStatus As Boolean
    Private m_boolTransportPortIsOpen As Boolean


    ''' <summary>
    ''' The selected method names. The parameterless constructor leaves them Nothing, which matches
    ''' no Case, so the PNP defaults run.
    ''' </summary>
    Private _ModemQueryMethod As String
    Private _PortsQueryMethod As String
    ''' <summary>
    ''' Time of the last completed non-test scan, from Utilities.curr_time_in_mili.
    ''' QuerySystemPortsAndModem compares it with the clock to enforce the 30-second spacing.
    ''' </summary>
    Private _LastScanTime As Long

    Public Property SelectedConnectionType As Utilities.TransportDevices
        Get
            Return m_enumSelectedonectionType
        End Get
        Set(value As Utilities.TransportDevices)
            m_enumSelectedonectionType = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the scan time as Integer while the field is a Long. Setting a value at least 30000
    ''' below the current clock lets the next scan run at once.
    ''' </summary>
    Public Property LastScanTime As Integer
        Set(value As Integer)
            _LastScanTime = value
        End Set
        Get
            Return _LastScanTime
        End Get
    End Property

    ''' <summary>
    ''' One SerialPort reused for every AT probe. WithEvents wires m_objSerialComm_DataReceived to
    ''' it. Each probe changes PortName, which only works while the port is closed.
    ''' </summary>
    Private WithEvents m_objSerialComm As New IO.Ports.SerialPort  'Used for CheckModemPresentBySerialComm
    ''' <summary>
    ''' Created fresh by WriteCommandToModem for each command, and signalled by the DataReceived
    ''' handler once a recognised reply arrives.
    ''' </summary>
    Private m_objMre As Threading.ManualResetEvent 'used for CheckModemPresentBySerialComm
    ''' <summary>
    ''' Collects reply text across DataReceived events until modem_respond recognises a result code.
    ''' </summary>
    Private m_strModemReadBuffer As String = ""

    ''' <summary>
    ''' When this is Modem, the skip-port rule also applies to modems, not only to plain ports.
    ''' </summary>
    Private m_enumSelectedonectionType As Utilities.TransportDevices 'this will be used to check what connection to use (com / modem)

    'Since some modem are not answering quickly, this will be the time we wait for them to answer
    Private m_intTimeoutWaitForModemResponse As Integer = 500
#End Region

#End Region


#Region "Constructor"
    ''' <summary>
    ''' Seeds the port arrays with one empty slot and the modem arrays with one empty-name record,
    ''' the shapes the list properties read as "nothing found". Logging stays off, the method names
    ''' stay Nothing and _LastScanTime stays 0.
    ''' </summary>
    Public Sub New()
        Me._Searcher.Query = New Management.ObjectQuery
        Me._VirtualPorts = New String(0) {}
        Me._TotalPorts = New String(0) {}
        Me._ModemsList = New _MODEM_DATA(0) {}
        Me._ModemsList(0) = New _MODEM_DATA
        Me._ModemsList(0).ComPortAttachedName = ""
        Me._ModemsList(0).Name = ""
        Me._ModemsList(0).IsInternal = False

        Me._AllModemsFoundForTest = New _MODEM_DATA(0) {}
        Me._AllModemsFoundForTest(0) = New _MODEM_DATA
        Me._AllModemsFoundForTest(0).ComPortAttachedName = ""
        Me._AllModemsFoundForTest(0).Name = ""
        Me._AllModemsFoundForTest(0).IsInternal = False


    End Sub

    ''' <summary>
    ''' Same seeding as the parameterless constructor, plus logging, transport status, both method
    ''' names and the AT reply timeout in milliseconds.
    ''' </summary>
    Public Sub New(_TransportConnectionStatus As Boolean, LogScanProcess As Boolean, Optional ModemQueryMethod As String = "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD", Optional PortsQueryMethod As String = "PQM_PNP_WITH_OPEN_FILE", Optional TimeoutWaitForModemResponse As Integer = 500)
        Me._Searcher.Query = New Management.ObjectQuery
        Me._VirtualPorts = New String(0) {}
        Me._TotalPorts = New String(0) {}
        Me._ModemsList = New _MODEM_DATA(0) {}
        Me._ModemsList(0) = New _MODEM_DATA
        Me._ModemsList(0).ComPortAttachedName = ""
        Me._ModemsList(0).Name = ""
        Me._ModemsList(0).IsInternal = False

        Me._AllModemsFoundForTest = New _MODEM_DATA(0) {}
        Me._AllModemsFoundForTest(0) = New _MODEM_DATA
        Me._AllModemsFoundForTest(0).ComPortAttachedName = ""
        Me._AllModemsFoundForTest(0).Name = ""
        Me._AllModemsFoundForTest(0).IsInternal = False

        _LogMe = LogScanProcess
        m_intTransportConnectionStatus = _TransportConnectionStatus
        _ModemQueryMethod = ModemQueryMethod
        _PortsQueryMethod = PortsQueryMethod
        ' -1 marks that no scan has run yet.
        _LastScanTime = -1
        m_intTimeoutWaitForModemResponse = TimeoutWaitForModemResponse
    End Sub
#End Region


#Region "Properties"

    ''' <summary>
    ''' Returns the internal array itself, so a caller that writes into it changes the names this
    ''' class exposes.
    ''' </summary>
    Public ReadOnly Property ModemQueryMethods As String()
        Get
            Return _MODEM_QUERY_METHODS
        End Get
    End Property

    Public Property CurrentModemQueryMethod() As String
        Get
            Return _ModemQueryMethod
        End Get
        Set(value As String)
            ' VB string equality treats Nothing as "", so Nothing and "" both restore the default
            ' modem method.
            If (value = "") Then value = "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD"
            _ModemQueryMethod = value
        End Set
    End Property

    Public ReadOnly Property PortsQueryMethods As String()
        Get
            Return _PORTS_QUERY_METHODS
        End Get
    End Property

    Public Property CurrentPortsQueryMethod() As String
        Get
            Return _PortsQueryMethod
        End Get
        Set(value As String)
            ' Nothing or "" restores the default port method.
            If (value = "") Then value = "PQM_PNP_WITH_OPEN_FILE"
            _PortsQueryMethod = value
        End Set
    End Property

    Public Property TransportConnectionStatus As Boolean
        Set(value As Boolean)
            m_intTransportConnectionStatus = value
        End Set
        Get
            Return m_intTransportConnectionStatus
        End Get
    End Property

    ''' <summary>
    ''' Write-only. Read only by the modem checks, alongside TransportConnectionStatus.
    ''' </summary>
    Public WriteOnly Property TransportPortIsOpen As Boolean
        Set(value As Boolean)
            m_boolTransportPortIsOpen = value
        End Set
    End Property

    ''' <summary>
    ''' Every WMI query in the class goes through this property, replacing the shared searcher's
    ''' query text.
    ''' </summary>
    Public Property QueryString As String
        Set(value As String)
            _Searcher.Query.QueryString = value
        End Set
        Get
            Return _Searcher.Query.QueryString
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of all serial ports find in system.
    ''' </summary>
    ''' <returns>string() - Serial ports name</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SystemSerialPorts As String()
        Get
            Dim Serial() As String
            ' An empty list gives Nothing rather than an empty array; otherwise the caller gets a
            ' new array copied from the list.
            If (m_listSerialPorts.Count = 0) Then
                Return Nothing
            End If
            Serial = m_listSerialPorts.ToArray
            Return Serial
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of all Virtual ports find in system.
    ''' </summary>
    ''' <returns>string() - Virtual ports name</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SystemVirtualPorts() As String()
        Get
            ' Detects the one-slot "" seed left by the constructor or by a query that yields a
            ' single unparseable name.
            If Me._VirtualPorts.Length = 1 And Me._VirtualPorts(0) = "" Then
                Return Nothing
            End If
            Return Me._VirtualPorts
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of all Serial and/or Virtual ports find in system.
    ''' </summary>
    ''' <returns>string() - all ports name</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PortsList() As String()
        Get
            ' Builds serial ports first and virtual ports after them, without removing duplicates.
            ' Example: serial {COM1, COM3} and virtual {COM3, COM5} give {COM1, COM3, COM3, COM5}.
            Dim bool_serial_port_found As Boolean = False
            Dim first_index_of_virtual_after_serial As Int16 = 0

            If Me.SystemSerialPorts Is Nothing And Me.SystemVirtualPorts Is Nothing Then
                Return Nothing
            End If

            If Me.SystemSerialPorts IsNot Nothing Then
                ' Sizes the array to the serial count and copies the serial list in from index 0.
                ReDim Me._TotalPorts(Me.m_listSerialPorts.Count - 1)
                Me.m_listSerialPorts.CopyTo(Me._TotalPorts, first_index_of_virtual_after_serial)
                bool_serial_port_found = True
            End If
            If Me.SystemVirtualPorts IsNot Nothing Then
                If bool_serial_port_found Then
                    ' The virtual ports are appended starting at the old length; ReDim Preserve
                    ' keeps the serial entries already copied.
                    first_index_of_virtual_after_serial = Me._TotalPorts.Length
                    ReDim Preserve Me._TotalPorts(Me._TotalPorts.Length + Me._VirtualPorts.Length - 1)
                    Me._VirtualPorts.CopyTo(Me._TotalPorts, first_index_of_virtual_after_serial)
                Else
                    ' With no serial ports, the array holds only the virtual ports.
                    ReDim Me._TotalPorts(Me._VirtualPorts.Length - 1)
                    Me._VirtualPorts.CopyTo(Me._TotalPorts, first_index_of_virtual_after_serial)
                End If
            End If

            Return Me._TotalPorts
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of Modems name find in system.
    ''' </summary>
    ''' <returns>string() - Modems list</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ModemsList() As String()
        Get
            ' Returns three shapes: Nothing when the last modem query found none or no modem
            ' passed the AT check; a one-element array holding Nothing for the empty-name seed;
            ' otherwise one name per record.
            Dim strModemsList() As String
            If (Me._ModemsList Is Nothing) Then Return Nothing
            ReDim strModemsList(0)

            ' And does not short-circuit, so Name is read even when Length is not 1; the array
            ' always has at least one element here.
            If Me._ModemsList.Length = 1 And Me._ModemsList(0).Name = "" Then
                Return strModemsList
            Else
                ReDim strModemsList(Me._ModemsList.Length - 1)
                For i As Integer = 0 To Me._ModemsList.Length - 1
                    strModemsList(i) = Me._ModemsList(i).Name
                Next
                Return strModemsList
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of Modems port (attached to modem) find in system.
    ''' </summary>
    ''' <returns>string() - Modems ports list</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ModemsPortsList() As String()
        Get
            ' Same three shapes as ModemsList, but carrying each record's attached COM port, index
            ' for index.
            Dim strModemsList() As String
            If (Me._ModemsList Is Nothing) Then Return Nothing
            ReDim strModemsList(0)

            If Me._ModemsList.Length = 1 And Me._ModemsList(0).Name = "" Then
                Return strModemsList
            Else
                ReDim strModemsList(Me._ModemsList.Length - 1)
                For i As Integer = 0 To Me._ModemsList.Length - 1
                    strModemsList(i) = Me._ModemsList(i).ComPortAttachedName
                Next
                Return strModemsList
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the live list, not a copy.
    ''' </summary>
    Public ReadOnly Property CompletePortsList As List(Of String)
        Get
            Return _AllPortsFoundForTest
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal array. It may be Nothing after a query that found no modems, and it may
    ''' be the same array as _ModemsList.
    ''' </summary>
    Public ReadOnly Property CompleteModemsList As _MODEM_DATA()
        Get
            Return _AllModemsFoundForTest
        End Get
    End Property

#End Region

#Region "query Functions (find Ports & Modems)"

    ''' <summary>
    ''' Runs the serial query with the current method, then the virtual-port query.
    ''' </summary>
    Private Sub QuerySystemPorts()
        QuerySerialPorts()
        QueryVirtualPorts()
    End Sub

    ''' <summary>
    ''' List.Remove removes only the first matching entry.
    ''' </summary>
    Private Sub RemoveModemCommFromSerialList(ByVal Port As String)
        Me.m_listSerialPorts.Remove(Port)
    End Sub

    ''' <summary>
    ''' This Sub scan the system and search for connected Ports
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub QuerySerialPorts(Optional ByVal IsTest As Boolean = False)
        Utilities.WriteLoggerFile("", "", 0, 0, vbTab & "****************************************************************************" & vbCrLf &
               vbTab & "***************   Ports Scan Start at (" & Utilities.curr_time_mili_resolution & ")  ***************" & vbCrLf &
               vbTab & "****************************************************************************", 0, _LogMe, False, "", False, False, "")

        ' Test mode always uses the PNP and SERIAL merge, whatever CurrentPortsQueryMethod says,
        ' and writes no end banner.
        If IsTest Then
            Query_Ports_PNP_AND_SERIAL()
        Else
            ' Each Case must match a name in _PORTS_QUERY_METHODS exactly; an unknown or Nothing
            ' name runs Query_Ports_PNP.
            Select Case CurrentPortsQueryMethod
                Case "PQM_PNP"
                    Query_Ports_PNP()
                Case "PQM_PNP_WITH_OPEN_FILE"
                    Query_Ports_PNP_WITH_OPEN_FILE()
                Case "PQM_SERIAL"
                    Query_Ports_SERIAL()
                Case "PQM_SERIAL_WITH_OPEN_FILE"
                    Query_Ports_SERIAL_WITH_OPEN_FILE()
                Case "PQM_SERIAL_OBJ_LIST"
                    Query_Ports_SERIAL_OBJ_LIST()
                Case "PQM_SERIAL_OBJ_LIST_WITH_OPEN_FILE"
                    Query_Ports_SERIAL_OBJ_LIST_WITH_OPEN_FILE()
                Case "PQM_PNP_AND_SERIAL"
                    Query_Ports_PNP_AND_SERIAL()
                Case "PQM_PNP_AND_SERIAL_WITH_OPEN_FILE"
                    Query_Ports_PNP_AND_SERIAL_WITH_OPEN_FILE()
                Case Else
                    Query_Ports_PNP()
            End Select

            Utilities.WriteLoggerFile("", "", 0, 0, vbTab & "****************************************************************************" & vbCrLf &
                   vbTab & "***************   Ports Scan ENDs at (" & Utilities.curr_time_mili_resolution & ")  ***************" & vbCrLf &
                   vbTab & "****************************************************************************", 0, _LogMe, False, "", False, False, "")
        End If
    End Sub

#Region "Ports Query"

#Region "Port Query 1"
    ''' <summary>
    ''' This method will query WMI for all com ports on system.
    ''' It can find System ports & Usb to Serial ports.
    ''' The ports might be available or might be busy.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Query_Ports_PNP()

        ' Both lists are cleared first, so a scan never adds to the previous scan's results.
        Me.m_listSerialPorts.Clear()
        Me._AllPortsFoundForTest.Clear()

        'Query for PnPEntity
        'Name = "Communications Port (COM29)"
        'Name = "Usb Serial Port (COM99)"
        'Caption = "Communications Port (COM29)"
        'Caption = "Usb Serial Port (COM99)"
        'Service = "Ser2pl" or Service = "Serial" and Service = "Usbser"
        Me.QueryString = "SELECT * FROM Win32_PnPEntity WHERE Service = 'Ser2pl' or Service = 'Serial'  or Name like '%(COM%' "
        Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Ports_PNP", 0, 0, "QueryString:" + Me.QueryString, 0, _LogMe, False, "", False, False, "")

        ' Get() runs the WMI query. Each Name is reduced to "COMn" by GetComName, and names that
        ' yield "" are dropped. Duplicate ports are not filtered.
        For Each retObject As Management.ManagementObject In _Searcher.Get()

            Dim port As String = GetComName(retObject("Name"))
            Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Ports_PNP", 0, 0, "Port found: " & port, 0, _LogMe, False, "", False, False, "")
            If port <> "" Then
                Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Ports_PNP", 0, 0, "Add: " & port, 0, _LogMe, False, "", False, False, "")
                Me._AllPortsFoundForTest.Add(port)
            End If
        Next

        ' Until an open-file check runs, the filtered list equals the unfiltered one.
        Me.m_listSerialPorts.AddRange(Me._AllPortsFoundForTest)
    End Sub
#End Region

#Region "Port Query 2"
    Private Sub Query_Ports_PNP_WITH_OPEN_FILE()
        Query_Ports_PNP()
        CheckPortStatusByAPI()
    End Sub
#End Region

#Region "Port Query 3"
    Private Sub Query_Ports_SERIAL()

        'Get Ports from classes Win32_SerialPort - this class returns only system serial ports (DO NOT include USB to SERIAL)
        'Name = "COM#"
        'Caption = "COM# (COM#)"
        'Description = "xxx communications port"
        Me._AllPortsFoundForTest.Clear()

        Me.QueryString = "SELECT * FROM Win32_SerialPort"
        Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySerialPorts", 0, 0, "QueryString:" + Me.QueryString, 0, _LogMe, False, "", False, False, "")

        For Each retObject As Management.ManagementObject In _Searcher.Get()

            Dim port As String = GetComName(retObject("Name"))
            If port <> "" Then
                Me._AllPortsFoundForTest.Add(port)
            End If
        Next

        ' Replaces the filtered list only after the WMI results are collected.
        Me.m_listSerialPorts.Clear()
        Me.m_listSerialPorts.AddRange(Me._AllPortsFoundForTest)
    End Sub
#End Region

#Region "Port Query 4"
    Private Sub Query_Ports_SERIAL_WITH_OPEN_FILE()
        Query_Ports_SERIAL()
        CheckPortStatusByAPI()
    End Sub
#End Region

#Region "Port Query 5"
    Private Sub Query_Ports_SERIAL_OBJ_LIST()
        Me._AllPortsFoundForTest.Clear()
        Me.m_listSerialPorts.Clear()
        ' GetPortNames names are stored as returned, without GetComName.
        Dim sArrayName() As String = SerialPort.GetPortNames
        Me._AllPortsFoundForTest.AddRange(sArrayName)
        Me.m_listSerialPorts.AddRange(Me._AllPortsFoundForTest)
    End Sub
#End Region

#Region "Port Query 6"
    Private Sub Query_Ports_SERIAL_OBJ_LIST_WITH_OPEN_FILE()
        Query_Ports_SERIAL_OBJ_LIST()
        CheckPortStatusByAPI()
    End Sub
#End Region

#Region "Port Query7"
    Private Sub Query_Ports_PNP_AND_SERIAL()
        Dim i As Integer = 0
        Dim j As Integer = 0

        'Get Ports from classes Win32_PnPEntity 
        Query_Ports_PNP()
        ' Copies the PNP result before Query_Ports_SERIAL clears the shared lists. A count of 0
        ' gives an empty array.
        Dim Port1() As String = New String(Me.m_listSerialPorts.Count - 1) {}
        Me.m_listSerialPorts.CopyTo(Port1)

        'Get Ports from classes Win32_SerialPort
        Query_Ports_SERIAL()
        ' Sized from m_listSerialPorts but filled from _AllPortsFoundForTest; Query_Ports_SERIAL
        ' has just made the two lists identical.
        Dim Port2() As String = New String(Me.m_listSerialPorts.Count - 1) {}
        Me._AllPortsFoundForTest.CopyTo(Port2)

        'Get biggest and smallest array of ports
        Dim BiggestArrayOfComPorts() As String = IIf(Port2.Length > Port1.Length, Port2, Port1)
        Dim SmallestArrayOfComPorts() As String = IIf(Port2.Length > Port1.Length, Port1, Port2)

        'Move over smallest array and find ports that is not part of biggest array
        Dim bln_is_port_exist As Boolean
        ' Exact string comparison, each smaller entry against every bigger entry. Duplicates
        ' already inside the bigger array are kept.
        For i = 0 To SmallestArrayOfComPorts.Length - 1
            bln_is_port_exist = False
            For j = 0 To BiggestArrayOfComPorts.Length - 1
                If SmallestArrayOfComPorts(i) = BiggestArrayOfComPorts(j) Then
                    bln_is_port_exist = True
                    Exit For
                End If
            Next
            If bln_is_port_exist = False Then
                ' Grows the array by one slot and writes the missing port into the new last slot.
                ReDim Preserve BiggestArrayOfComPorts(BiggestArrayOfComPorts.Length)
                BiggestArrayOfComPorts(BiggestArrayOfComPorts.Length - 1) = SmallestArrayOfComPorts(i)
            End If
        Next

        'Ok - we have our BiggestArrayOfComPorts!!
        Me._AllPortsFoundForTest.Clear()
        ' The merged list becomes both the unfiltered list and the filtered list.
        Me._AllPortsFoundForTest.AddRange(BiggestArrayOfComPorts)

        Me.m_listSerialPorts.Clear()
        Me.m_listSerialPorts.AddRange(Me._AllPortsFoundForTest)
    End Sub
#End Region

#Region "Port Query 8"
    Private Sub Query_Ports_PNP_AND_SERIAL_WITH_OPEN_FILE()
        Query_Ports_PNP_AND_SERIAL()
        CheckPortStatusByAPI()
    End Sub
#End Region

    ''' <summary>
    ''' Builds _AllPortsFoundForTest from GetPortNames, then adds names found only by the
    ''' Win32_PnPEntity query or only by the Win32_SerialPort query, logging what each source added.
    ''' </summary>
    Private Sub QueryAllPortForTest()
        Dim bln_port_found As Boolean
        Dim str_ports As String
        Try
            bln_port_found = False

            'Get device count - using SerialPort Class
            Dim Port1() As String 'These are ports for VB object: Port1()
            Dim port As String

            Port1 = SerialPort.GetPortNames

            Me._AllPortsFoundForTest.Clear()
            For Each port In Port1
                ' GetPortNames entries have no parentheses, so GetComName takes its
                ' digit-gathering path; "COM7" stays "COM7".
                port = GetComName(port)
                Me._AllPortsFoundForTest.Add(port)
                If str_ports <> "" Then str_ports &= ", "
                str_ports &= port
            Next

            Utilities.WriteLoggerFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, "Port received from SerialPort.GetPortNames: " & str_ports, 0, True, False, "", False, False, "")

            str_ports = ""
            'Get device count - Query WMI for pnp entities in system
            'We check the 'Name' field for 'COM' so we are sure we catch enough
            Me.QueryString = "SELECT * FROM Win32_PnPEntity WHERE Service = 'Ser2pl' or Service = 'Serial'  or Name like '%(COM%' "
            Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySerialPorts", 0, 0, "QueryString:" + Me.QueryString, 0, _LogMe, False, "", False, False, "")

            Dim str_pnp_entities_port As String
            For Each retObject As Management.ManagementObject In _Searcher.Get()

                str_pnp_entities_port = GetComName(retObject("Name"))
                bln_port_found = False
                If str_pnp_entities_port <> "" Then
                    For Each serial_port As String In Me._AllPortsFoundForTest
                        If serial_port.Contains(str_pnp_entities_port) Then
                            bln_port_found = True
                            Exit For
                        End If
                    Next
                    If bln_port_found = False Then
                        Me._AllPortsFoundForTest.Add(str_pnp_entities_port)
                        If str_ports <> "" Then str_ports &= ", "
                        str_ports &= str_pnp_entities_port
                    End If
                End If
            Next

            If Not bln_port_found Then str_ports = "All Ports received from query were found"

            Utilities.WriteLoggerFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, "Port received from  query: SELECT * FROM Win32_PnPEntity WHERE Service = 'Ser2pl' or Service = 'Serial'  or Name like '%(COM%' : " & str_ports, 0, True, False, "", False, False, "")

            'Get devices info - serial port
            str_ports = ""
            Me.QueryString = "SELECT * FROM Win32_SerialPort"
            Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySerialPorts", 0, 0, "QueryString:" + Me.QueryString, 0, _LogMe, False, "", False, False, "")

            Dim str_serial_port As String
            For Each retObject As Management.ManagementObject In _Searcher.Get()

                str_serial_port = GetComName(retObject("Name"))
                bln_port_found = False

                If str_serial_port <> "" Then
                    For Each serial_port As String In Me._AllPortsFoundForTest
                        If serial_port.Contains(str_serial_port) Then
                            bln_port_found = True
                            Exit For
                        End If
                    Next

                    If bln_port_found = False Then
                        Me._AllPortsFoundForTest.Add(str_serial_port)
                        If str_ports <> "" Then str_ports &= ", "
                        str_ports &= str_serial_port
                    End If
                End If
            Next
            If Not bln_port_found Then str_ports = "All Ports received from query were found"
            Utilities.WriteLoggerFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, "Port received from  query: SELECT * FROM Win32_SerialPort: " & str_ports, 0, True, False, "", False, False, "")

        Catch ex As Exception
            ' Errors are logged, not rethrown, so _AllPortsFoundForTest may be left partly filled.
            Utilities.WriteErrorToFile("clsDeviceScanner", "QueryAllPortForTest", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' This method will query WMI for all Virtual ports on system.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub QueryVirtualPorts()
        ' The array is sized from the Count of one Get() call and filled while enumerating a
        ' second Get(). Entries whose name GetComName cannot parse stay "".
        Dim i As Integer = 0

        'Get devices info
        'Name = "Communications Port (COM29)"
        'Name = "Usb Serial Port (COM99)"
        'Caption = "Communications Port (COM29)"
        'Caption = "Usb Serial Port (COM99)"
        'Service = "Ser2pl"
        Me.QueryString = "SELECT * FROM Win32_PnPEntity WHERE DeviceID like '%PORTS%' or Name like '%(COM%' "
        ' A query that returns nothing gives a zero-length array, not the "" seed.
        ReDim Me._VirtualPorts(_Searcher.Get().Count - 1)

        For Each retObject As Management.ManagementObject In _Searcher.Get()
            Me._VirtualPorts(i) = GetComName(retObject("Name"))
            i = i + 1
        Next

    End Sub

    ''' <summary>
    ''' This method test if the required port is open or use by other program
    ''' </summary>
    ''' <returns>True if port is accessible. Else, False</returns>
    ''' <remarks></remarks>
    Private Function PortExist(ByVal port_name As String) As Boolean

        ' Opens the port with share mode 0, so a port another handle already holds fails to open
        ' and reports DISCONNECTED. The handle is released at once.
        Dim handle As IntPtr

        'This block of "Try Catch" code is file the need to systematic check if we can acces the com port.
        'This is done by using a direct call to kernel32.dll and use CreateFile function.
        Try
            Utilities.WriteLoggerFile("clsDevicesScanner", "PortExist", 0, 0, "CreateFile for: " + port_name, 0, _LogMe, False, "", False, False, "")
            ' The device-namespace prefix makes CreateFile open the name as a device rather than
            ' as a file in the working directory.
            handle = CreateFile("\\.\\" + port_name, GENERIC_READ Or GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
            Utilities.WriteLoggerFile("clsDevicesScanner", "PortExist", 0, 0, "CreateFile return: " + handle.ToInt32.ToString, 0, _LogMe, False, "", False, False, "")

            If (handle.ToInt32 = -1) Then
                PortExist = DISCONNECTED
            Else
                PortExist = CONNECTED
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsDevicesScanner", "PortExist", 0, 0, "CreateFile Error: " + ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
        Utilities.WriteLoggerFile("clsDevicesScanner", "PortExist", 0, 0, "CloseHandle for: " + port_name, 0, _LogMe, False, "", False, False, "")
        Try
            If handle.ToInt32 <> -1 Then
                ' When a handle was obtained, the result is replaced by CloseHandle's result, so a
                ' port that opens but cannot be released reports False.
                PortExist = CloseHandle(handle)
                If PortExist = False Then
                    Utilities.WriteErrorToFile("clsDevicesScanner", "PortExist", 0, 0, "Unable to release handle", 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                End If
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsDevicesScanner", "PortExist", 0, 0, "CloseHandle Error: " + ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try

        Return PortExist
    End Function

    ''' <summary>
    ''' This method rebuilds the serial ports list from all ports found, keeping the port in use.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckPortStatusByAPI()
        ' Rebuilds m_listSerialPorts from _AllPortsFoundForTest. The skip port is kept untested;
        ' every other port is kept only if PortExist can open it.
        Dim i As Integer = 0
        Dim port_str As String = ","
        Dim port As String
        Me.m_listSerialPorts.Clear()

        For Each port In Me._AllPortsFoundForTest
            Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "port found: " & port, 0, _LogMe, False, "", False, False, "")
            ' Both sides are upper-cased and stripped of " (COMMUNICATOR)". Example: skip port
            ' "com3 (Communicator)" and found port "COM3" both become "COM3", so COM3 is kept
            ' without being opened.
            If Me._SkipPort.ToUpper.Replace(" (COMMUNICATOR)", "") = port.ToUpper.Replace(" (COMMUNICATOR)", "") Then
                Me.m_listSerialPorts.Add(port)
                Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "Add SKIPED port : " & port, 0, _LogMe, False, "", False, False, "")
            Else
                Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "Check port : " & port & " status", 0, _LogMe, False, "", False, False, "")
                ' A port held open elsewhere, or missing, is dropped from the filtered list but
                ' stays in _AllPortsFoundForTest.
                If PortExist(port) Then
                    Me.m_listSerialPorts.Add(port)
                    Utilities.WriteLoggerFile("clsDevicesScanner", "CheckPortStatusByAPI", 0, 0, "port : " & port & " Status is OK and added to list", 0, _LogMe, False, "", False, False, "")
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' This Method gets a port as string and manipule it into COM# and number of com port.
    ''' Extract -> COM 7 From Usb Serial Port (COM7)
    ''' </summary>
    ''' <param name="full_name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetComName(ByVal full_name As String) As String
        ' Returns the text between the last "(" and ")", or "COM" plus the digits after "COM", or
        ' "" when neither form is present. Example: "Usb Serial Port (COM7)" gives index_start 17
        ' and index_end 21, so Substring(17, 4) = "COM7".
        Dim com_name As String = full_name
        Dim com_number As String
        ' Int16 indices limit names to 32767 characters.
        Dim index_start As Int16 = com_name.LastIndexOf("(") + 1
        Dim index_end As Int16 = com_name.LastIndexOf(")")
        ' Without parentheses both LastIndexOf calls give -1, so the sum is 0 + -1 = -1 and the
        ' fallback runs. Empty parentheses "()" give 1 + 1 = 2 and also fall back.
        If index_start + index_end < 3 Then
            If full_name.Contains("COM") Then
                ' Collects every digit after the first "COM" and skips any non-digit characters.
                ' Example: "xCOM12" gives "COM12".
                For i As Integer = full_name.IndexOf("COM") + 3 To full_name.Length - 1
                    Dim current_number As String = full_name.Substring(i, 1)
                    If IsNumeric(current_number) Then
                        com_number &= current_number
                    End If
                Next
                com_name = "COM" & com_number
                Return com_name
            End If
            Return ""
        End If
        ' Example: "Port (x) (COM4)" uses the last pair, giving "COM4".
        com_name = com_name.Substring(index_start, (index_end - index_start))
        Return com_name
    End Function

#End Region

#Region "modem query"


    ''' <summary>
    ''' Test mode always uses the POTS query and writes no end banner.
    ''' </summary>
    Private Sub QueryAllModems(Optional ByVal IsTest As Boolean = False)
        Utilities.WriteLoggerFile("", "", 0, 0, vbTab & "****************************************************************************" & vbCrLf &
               vbTab & "***************   Modem Scan Start at (" & Utilities.curr_time_mili_resolution & ")  ***************" & vbCrLf &
               vbTab & "****************************************************************************", 0, _LogMe, False, "", False, False, "")
        If IsTest Then
            Query_Modem_POTS()
        Else
            ' Each Case must match a name in _MODEM_QUERY_METHODS exactly; an unknown or Nothing
            ' name runs Query_Modem_PNP.
            Select Case CurrentModemQueryMethod
                Case "MQM_POTS"
                    Query_Modem_POTS()
                Case "MQM_POTS_WITH_OPEN_FILE"
                    Query_Modem_POTS_WITH_OPEN_FILE()
                Case "MQM_POTS_WITH_AT_CMD"
                    Query_Modem_POTS_WITH_AT_CMD()
                Case "MQM_POTS_WITH_OPEN_FILE_AND_AT_CMD"
                    Query_Modem_POTS_WITH_OPEN_FILE_AND_AT_CMD()

                Case "MQM_PNP"
                    Query_Modem_PNP()
                Case "MQM_PNP_WITH_OPEN_FILE"
                    Query_Modem_PNP_WITH_OPEN_FILE()
                Case "MQM_PNP_WITH_AT_CMD"
                    Query_Modem_PNP_WITH_AT_CMD()
                Case "MQM_PNP_WITH_OPEN_FILE_AND_AT_CMD"
                    Query_Modem_PNP_WITH_OPEN_FILE_AND_AT_CMD()

                Case "MQM_PNP_AND_POTS"
                    Query_Modem_PNP_AND_POTS()
                Case "MQM_PNP_AND_POTS_WITH_OPEN_FILE"
                    Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE()
                Case "MQM_PNP_AND_POTS_WITH_AT_CMD"
                    Query_Modem_PNP_AND_POTS_WITH_AT_CMD()
                Case "MQM_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD"
                    Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD()
                Case Else
                    Query_Modem_PNP() 'Default
            End Select

            Utilities.WriteLoggerFile("", "", 0, 0, vbTab &
                   "****************************************************************************" & vbCrLf &
                   vbTab &
                   "***************   Modem Scan ENDs at (" & Utilities.curr_time_mili_resolution & ")  ***************" &
                   vbCrLf &
                   vbTab &
                   "****************************************************************************", 0, _LogMe, False, "", False, False, "")
        End If

    End Sub

#Region "MODEM QUERY"
    'number 1
    Private Sub Query_Modem_POTS()
        ' i starts at 0, so the first call to AddModemToList shrinks any older array to one slot,
        ' and the final length equals the number of modems added this time.
        Dim i As Integer = 0

        'Get Modems info from Win32_POTSModem
        'Name = "Standard 56000 bps Modem"
        'Description = "Standard 56000 bps Modem"
        'DeviceID = "{4d36e972-e325-11ce-bfc1-08002be10318}\0000"
        'AttachedTo = "COM17"
        Me.QueryString = "SELECT * FROM Win32_POTSModem WHERE PNPDeviceID like '%MODEM%' or DeviceID LIKE '%Modem%' or Name LIKE '%Modem%'  or Caption LIKE '%Modem%' or DeviceType LIKE '%Modem%'"

        Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "QueryString:" & vbCrLf &
                    "***************" & vbCrLf & Me.QueryString & vbCrLf &
                    "***************", 0, _LogMe, False, "", False, False, "")
        ' Count and the For Each each call Get(), so the query runs twice.
        If (Me._Searcher.Get().Count > 0) Then
            i = 0
            For Each retObject As Management.ManagementObject In _Searcher.Get()

                ' The literal "" is copied into a temporary for the ByRef parameter, so the
                ' port-seen list starts empty on every call and every modem is added.
                AddModemToList(retObject, Me._AllModemsFoundForTest, i, "")
                Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "Modem found and add to list: " & retObject("Name") & " Attached port: " & retObject("AttachedTo"), 0, _LogMe, False, "", False, False, "")
            Next
            ' Both fields now refer to the same array, so later in-place edits of _ModemsList
            ' elements also appear in CompleteModemsList.
            Me._ModemsList = Me._AllModemsFoundForTest
            Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "Number of items found:" & Me._AllModemsFoundForTest.Length.ToString, 0, _LogMe, False, "", False, False, "")
        Else
            Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_POTS", 0, 0, "No items found!", 0, _LogMe, False, "", False, False, "")
            ' No modems leaves both fields Nothing. ModemsList then returns Nothing, and both
            ' check routines return immediately.
            Me._AllModemsFoundForTest = Nothing
            Me._ModemsList = Nothing
        End If
    End Sub

    'number 2
    Private Sub Query_Modem_POTS_WITH_OPEN_FILE()
        Query_Modem_POTS()
        CheckModemPresentByAPI()
    End Sub

    'number 3
    Private Sub Query_Modem_POTS_WITH_AT_CMD()
        Query_Modem_POTS()
        CheckModemPresentByATCommands()
    End Sub

    'number 4
    Private Sub Query_Modem_POTS_WITH_OPEN_FILE_AND_AT_CMD()
        Query_Modem_POTS_WITH_OPEN_FILE()
        CheckModemPresentByATCommands()
    End Sub

    'number 5
    Private Sub Query_Modem_PNP()
        'We can get ModemInfo, PortsInfo, Devices Info 
        Dim i As Integer = 0
        'Get Devices Info 'Win32_PnPEntity
        'Name = "Communications Port (COM17)"
        'Service = "Modem"
        'CompatibleID = "*PNP0500"

        Me.QueryString = "SELECT * FROM Win32_PnPEntity WHERE Service = 'Modem'"
        Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "Me.QueryString:" & vbCrLf &
                    "***************" & vbCrLf & Me.QueryString & vbCrLf &
                    "***************", 0, _LogMe, False, "", False, False, "")
        ' Win32_PnPEntity objects have no AttachedTo, so AddModemToList falls back to an empty
        ' port; the checks later look the port up with GetModemAttachedPort.
        If (Me._Searcher.Get().Count > 0) Then

            For Each retObject As Management.ManagementObject In _Searcher.Get()

                AddModemToList(retObject, Me._AllModemsFoundForTest, i, "")
                Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "Modem found and add to list: " & retObject("Name"), 0, _LogMe, False, "", False, False, "")
            Next
            Me._ModemsList = Me._AllModemsFoundForTest
            Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "Number of items found:" & Me._AllModemsFoundForTest.Length.ToString, 0, _LogMe, False, "", False, False, "")
        Else
            Utilities.WriteLoggerFile("clsDevicesScanner", "Query_Modem_PNP", 0, 0, "No items found!", 0, _LogMe, False, "", False, False, "")
            Me._AllModemsFoundForTest = Nothing
            Me._ModemsList = Nothing
        End If
    End Sub

    'number 6 
    Private Sub Query_Modem_PNP_WITH_OPEN_FILE()
        Query_Modem_PNP()
        CheckModemPresentByAPI()
    End Sub

    'number 7
    Private Sub Query_Modem_PNP_WITH_AT_CMD()
        Query_Modem_PNP()
        CheckModemPresentByATCommands()
    End Sub

    'number 8
    Private Sub Query_Modem_PNP_WITH_OPEN_FILE_AND_AT_CMD()
        Query_Modem_PNP_WITH_OPEN_FILE()
        CheckModemPresentByATCommands()
    End Sub

    'number 9
    Private Sub Query_Modem_PNP_AND_POTS()
        Dim i As Integer = 0
        Dim j As Integer = 0

        'Get modems info (POTS)
        Query_Modem_POTS()
        ' ReDim Preserve in AddModemToList allocates a new array, so Modems1 keeps the POTS
        ' results after Query_Modem_PNP refills the field.
        Dim Modems1() As _MODEM_DATA = Me._AllModemsFoundForTest

        'Get devices info
        Query_Modem_PNP()
        ' Query_Modem_PNP also sets _ModemsList to its own results; the merged list replaces
        ' them below.
        Dim Modems2() As _MODEM_DATA = Me._AllModemsFoundForTest

        ' With neither source finding a modem, both fields are already Nothing from
        ' Query_Modem_PNP.
        If Modems1 Is Nothing And Modems2 Is Nothing Then Exit Sub
        ' With only PnP modems, _ModemsList already holds them from Query_Modem_PNP.
        If Modems1 Is Nothing Then
            Me._AllModemsFoundForTest = Modems2
            Exit Sub
        End If

        ' With only POTS modems, Query_Modem_PNP has set _ModemsList to Nothing, so it is restored
        ' here.
        If Modems2 Is Nothing Then
            Me._AllModemsFoundForTest = Modems1
            Me._ModemsList = Me._AllModemsFoundForTest
            Exit Sub
        End If

        'Get biggest and smallest array of modems
        Dim BiggestArray() As _MODEM_DATA = IIf(Modems1.Length > Modems2.Length, Modems1, Modems2)
        Dim SmallestArray() As _MODEM_DATA = IIf(Modems1.Length > Modems2.Length, Modems2, Modems1)

        'Move over smallest array and find modems that is not part of biggest array
        Dim bln_is_port_exist As Boolean
        For i = 0 To SmallestArray.Length - 1
            bln_is_port_exist = False
            For j = 0 To BiggestArray.Length - 1
                ' Records with the same Name are treated as one modem; the port is copied into
                ' whichever side lacks it.
                If SmallestArray(i).Name = BiggestArray(j).Name Then
                    'This is same modem from the POTS SRC 
                    If SmallestArray(i).ComPortAttachedName = "" And BiggestArray(j).ComPortAttachedName <> "" Then SmallestArray(i).ComPortAttachedName = BiggestArray(j).ComPortAttachedName
                    If BiggestArray(j).ComPortAttachedName = "" And SmallestArray(i).ComPortAttachedName <> "" Then BiggestArray(j).ComPortAttachedName = SmallestArray(i).ComPortAttachedName
                    bln_is_port_exist = True
                    Exit For
                End If
            Next
            If bln_is_port_exist = False Then
                ' Length is passed to the ByRef index as a temporary, so the record is appended at
                ' the end and the array grows by one.
                AddModemToList(SmallestArray(i), BiggestArray, BiggestArray.Length, "")
            End If
        Next

        'Ok - we have our BiggestArrayOfDevices!!
        Me._AllModemsFoundForTest = BiggestArray
        ' _ModemsList and _AllModemsFoundForTest share the merged array.
        Me._ModemsList = Me._AllModemsFoundForTest
    End Sub

    'number 10
    Private Sub Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE()
        Query_Modem_PNP_AND_POTS()
        CheckModemPresentByAPI()
    End Sub

    'number 11
    Private Sub Query_Modem_PNP_AND_POTS_WITH_AT_CMD()
        Query_Modem_PNP_AND_POTS()
        CheckModemPresentByATCommands()
    End Sub

    'number 12
    Private Sub Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE_AND_AT_CMD()
        Query_Modem_PNP_AND_POTS_WITH_OPEN_FILE()
        CheckModemPresentByATCommands()
    End Sub

#End Region

#Region "MODEMS ACTIONS"

    ''' <summary>
    ''' Rebuilds _ModemsList from the unfiltered modems. Each modem is kept only if it is the
    ''' skip-port modem, or if its port opens and shows CTS and DSR.
    ''' </summary>
    Private Sub CheckModemPresentByAPI()
        Dim i As Integer = 0
        ' A local started with "," and passed ByRef, so AddModemToList records every port it adds.
        ' Example: after a modem on COM3 it holds ",COM3,", and a second modem on COM3 is skipped.
        ' Only one modem with an unknown port can be kept.
        Dim str_modems As String = ","
        If Me._AllModemsFoundForTest Is Nothing Then Exit Sub
        ' ReDim without Preserve creates a new one-slot array with a default record, detaching
        ' _ModemsList from _AllModemsFoundForTest. If no modem is added, that slot keeps Name
        ' Nothing.
        ReDim Me._ModemsList(0)
        Try
            For Each modem As _MODEM_DATA In Me._AllModemsFoundForTest
                Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Modem found: " & modem.Name & " Attached port: " & modem.ComPortAttachedName, 0, _LogMe, False, "", False, False, "")
                ' modem is the loop's copy of the structure, so a port found here goes into the
                ' _ModemsList entry but not back into _AllModemsFoundForTest.
                If modem.ComPortAttachedName = "" Then
                    modem.ComPortAttachedName = GetModemAttachedPort(modem)
                End If
                ' The caller's own open modem port would fail the exclusive open in ModemExist, so
                ' it is kept without a test when the connection type is Modem.
                If Me._SkipPort = modem.ComPortAttachedName And Me.SelectedConnectionType = Utilities.TransportDevices.Modem Then
                    'Since modem connection is still active, we will skip the check on this port by simply adding it to modem list
                    AddModemToList(modem, Me._ModemsList, i, str_modems)
                    Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Add SKIPED Modem : " & modem.Name & " Attached port: " & modem.ComPortAttachedName, 0, _LogMe, False, "", False, False, "")
                Else
                    Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Check if Modem : " & modem.Name & " Attached port: " & modem.ComPortAttachedName & " In Alive!!", 0, _LogMe, False, "", False, False, "")
                    If (ModemExist(modem.ComPortAttachedName, modem.IsInternal)) Then
                        AddModemToList(modem, Me._ModemsList, i, str_modems) 'Since This modem Attached port is NOT the one in use, we will check if the correct modem is active!!

                        Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, "Modem : " & modem.Name & " Is Alive and added to list", 0, _LogMe, False, "", False, False, "")

                        'Remove any port used for transport connection (so it will not be tested as modem)
                        If Me.m_listSerialPorts.Contains(modem.ComPortAttachedName) And (Me.m_intTransportConnectionStatus Or Me.m_boolTransportPortIsOpen) Then
                            ' Happens only while a transport connection or an open port is
                            ' reported; List.Remove drops only the first match.
                            Me.m_listSerialPorts.Remove(modem.ComPortAttachedName)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' On an error the modems added so far remain in _ModemsList.
            Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByAPI", 0, 0, ex.ToString, 0, False, False, "", False, False, "")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps only the _ModemsList entries that are the active skip-port modem or that answer an AT
    ''' command. If none qualify, _ModemsList ends as Nothing.
    ''' </summary>
    Private Sub CheckModemPresentByATCommands()
        Dim i, j As Integer
        If Me._ModemsList Is Nothing Then Exit Sub
        Dim ModemsListFiltered() As _MODEM_DATA
        j = 0
        For i = 0 To Me._ModemsList.Length - 1
            ' Skips the default slot that CheckModemPresentByAPI leaves with Name Nothing when it
            ' kept no modem.
            If Not Me._ModemsList(i).Name Is Nothing Then
                ' Writes into the array element itself. When no API check ran, that array is
                ' shared with _AllModemsFoundForTest, so the port appears there too.
                If Me._ModemsList(i).ComPortAttachedName = "" Then
                    Me._ModemsList(i).ComPortAttachedName = GetModemAttachedPort(Me._ModemsList(i))
                End If
                Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByATCommands", 0, 0, "Check Modem: " & Me._ModemsList(i).Name & " (port: " & Me._ModemsList(i).ComPortAttachedName & ") Is EXIST (chaecked by AT command)!!", 0, _LogMe, False, "", False, False, "")

                ' Unlike CheckModemPresentByAPI, this also needs a reported transport connection
                ' or open port before the modem is kept untested.
                If Me._SkipPort = Me._ModemsList(i).ComPortAttachedName And (Me.m_intTransportConnectionStatus Or Me.m_boolTransportPortIsOpen) And Me.SelectedConnectionType = Utilities.TransportDevices.Modem Then
                    'Since modem connection is still active, we will skip the check on this port by simply adding it to modem list
                    ReDim Preserve ModemsListFiltered(j)
                    ' ReDim Preserve on the line above grows the filtered array by one for each
                    ' kept modem.
                    ModemsListFiltered(j) = Me._ModemsList(i)
                    j = j + 1
                    'Remove any port used for transport connection (so it will not be tested as modem)
                    If Me.m_listSerialPorts.Contains(Me._ModemsList(i).ComPortAttachedName) Then
                        Me.m_listSerialPorts.Remove(Me._ModemsList(i).ComPortAttachedName)
                    End If
                Else
                    'Since This modem Attached port is NOT the one in use, we will check if the correct modem is active!!
                    If CheckModemPresentBySerialComm(Me._ModemsList(i).ComPortAttachedName) Then
                        Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByATCommands", 0, 0, "Modem : " & Me._ModemsList(i).Name & " (port: " & Me._ModemsList(i).ComPortAttachedName & ") EXIST (chaecked by AT command)!!", 0, _LogMe, False, "", False, False, "")

                        ReDim Preserve ModemsListFiltered(j)
                        ModemsListFiltered(j) = Me._ModemsList(i)
                        j = j + 1

                        'Remove any port used for transport connection (so it will not be tested as modem)
                        If Me.m_listSerialPorts.Contains(Me._ModemsList(i).ComPortAttachedName) Then
                            Me.m_listSerialPorts.Remove(Me._ModemsList(i).ComPortAttachedName)
                        End If
                    Else
                        Utilities.WriteLoggerFile("clsDevicesScanner", "CheckModemPresentByATCommands", 0, 0, "Modem : " & Me._ModemsList(i).Name & " (port: " & Me._ModemsList(i).ComPortAttachedName & ") DO NOT EXIST (chaecked by AT command)!!", 0, _LogMe, False, "", False, False, "")
                    End If
                End If
            End If
        Next
        ' Nothing when no modem was kept.
        Me._ModemsList = ModemsListFiltered
    End Sub


    ''' <summary>
    ''' This method open com port, test for connection, close port and return a result.
    ''' This method is called from CheckModemPresentByATCommands for every modem port.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function CheckModemPresentBySerialComm(ByVal port_name As String) As Boolean
        ' Returns True only if the port opens and a recognised reply to "AT" arrives within the
        ' timeout. Every path leaves the shared port closed, which the next probe needs in order
        ' to change PortName.
        Dim bln_return_val As Boolean = True
        Dim com_str As String

        'Set Modem Params
        Me.m_objSerialComm.StopBits = IO.Ports.StopBits.One
        ' Settings are applied while the port is closed. Parity and the read timeout keep whatever
        ' values the SerialPort already has.
        Me.m_objSerialComm.DataBits = 8
        ' A threshold of 1 raises DataReceived as soon as any byte arrives, so short replies are
        ' seen promptly.
        Me.m_objSerialComm.ReceivedBytesThreshold = 1
        Me.m_objSerialComm.WriteTimeout = 300

        Me.m_objSerialComm.DtrEnable = True

        'these 2 lines on will allow the connection but only AT command will work
        Me.m_objSerialComm.Handshake = IO.Ports.Handshake.None
        ' Handshake None with RTS off and DTR on; the comment above says only AT commands work in
        ' this state.
        Me.m_objSerialComm.RtsEnable = False

        Me.m_objSerialComm.BaudRate = 9600
        ' Only PortName differs between probes; all other settings repeat on every call.
        Me.m_objSerialComm.PortName = port_name

        'Try connection
        Try
            Utilities.WriteLoggerFile("PortComm", "test_modem_connection NEW", 0, 0, "Test if Modem is connected and in Online status", 0, True, True, "", False, False, "")
            Me.m_objSerialComm.RtsEnable = False

            Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "Try to OpenPort in rate of 9600 (PortName:" & Me.m_objSerialComm.PortName & ")", 0, True, True, "", False, False, "")
            Try
                Me.m_objSerialComm.Open()
            Catch ex As Exception
                bln_return_val = False
                Utilities.WriteErrorToFile("PortComm", "test_modem_connection", 0, 0, "FAILED to OpenPort in rate of 9600 (PortName:" & Me.m_objSerialComm.PortName & ")" & vbCrLf & ex.ToString, 0, True, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            End Try
            ' A port that cannot be opened is reported absent without sending anything.
            If (Not bln_return_val) Then Return False
            Me.m_objSerialComm.DtrEnable = True
            ' Waits 100 ms after raising DTR before the AT command is written.
            System.Threading.Thread.Sleep(100)
            bln_return_val = False
            com_str = "AT"
            Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "Send " & com_str & " command to modem (PortName:" & Me.m_objSerialComm.PortName & ")", 0, True, True, "", False, False, "")
            ' The reply is judged only by whether a recognised result code arrived; its content is
            ' not checked further.
            If WriteCommandToModem(com_str) Then
                bln_return_val = True
                Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "Received response from modem (PortName:" & Me.m_objSerialComm.PortName & ")", 0, True, True, "", False, False, "")
            Else
                Utilities.WriteLoggerFile("PortComm", "test_modem_connection", 0, 0, "NO response received from modem (PortName:" & Me.m_objSerialComm.PortName & ")", 0, True, True, "", False, False, "")
            End If
            Me.m_objSerialComm.Close()

            Return bln_return_val
        Catch ex As Exception
            Utilities.WriteErrorToFile("PortComm", "test_modem_connection", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            ' Reached only when something after Open throws, so the port is closed before
            ' returning False.
            If Me.m_objSerialComm.IsOpen() Then Me.m_objSerialComm.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This method Sending command to modem and return (TRUE) if modem respond.
    ''' </summary>
    ''' <param name="cmd">Command to check = 'AT', 'ATE', 'ATL', 'ATM', 'ATS3=43', 'ATS37=10'</param>
    ''' <returns>TRUE if modem respond to command, Else FALSE</returns>
    ''' <remarks>
    ''' This Procedure use m_objSerialComm OBJECT.
    ''' </remarks>
    Private Function WriteCommandToModem(cmd As String) As Boolean
        ' Sends cmd followed by CR LF on the already open m_objSerialComm, then blocks up to
        ' m_intTimeoutWaitForModemResponse ms (500 by default) for the DataReceived handler to
        ' signal a recognised reply.
        Dim modem_return As Boolean = False
        Dim modem_alive As Boolean = False
        Try
            ' The buffer and the event are reset before writing, so no earlier text or earlier
            ' signal can satisfy this command.
            Me.m_strModemReadBuffer = ""
            Me.m_objMre = New Threading.ManualResetEvent(False)
            Utilities.WriteLoggerFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "Send Modem At Command: " + cmd + ", comm port: " + Me.m_objSerialComm.PortName, 0, modem_alive, True, "", False, False, "")
            ' A write that exceeds WriteTimeout (300 ms) throws and is reported as no response.
            Me.m_objSerialComm.Write(cmd & vbCrLf) ' write modem command

            'This part wait for event from m_objSerialComm_DataReceived to be fired
            modem_return = m_objMre.WaitOne(m_intTimeoutWaitForModemResponse, False)

            ' A timeout is logged as an error; the caller still gets False.
            If Not modem_return Then
                Utilities.WriteErrorToFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "Timeout (" & Me.m_intTimeoutWaitForModemResponse & "ms) Waiting for modem to response to Command: " + cmd + ", comm port: " + Me.m_objSerialComm.PortName, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            End If
            ' The event is closed after each command; the next command creates a new one.
            m_objMre.Close()

            Utilities.WriteLoggerFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "Modem At Command return result: " + modem_return.ToString, 0, modem_alive, True, "", False, False, "")
            Return modem_return
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsDeviceScanner", "WriteCommandToModem", 0, 0, "ERROR ON COMMAND: " & cmd & " --> " & vbTab + ex.ToString, 0, True, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' This Sub is activated only when a connection with modem is establish and modem answers our command.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub m_objSerialComm_DataReceived(sender As Object, e As System.IO.Ports.SerialDataReceivedEventArgs) Handles m_objSerialComm.DataReceived
        ' SerialPort raises this event on a worker thread, not on the thread waiting in
        ' WriteCommandToModem; the event object is their only signal.
        Try
            Dim modem_full_respond As String = ""
            ' ReadExisting takes whatever has arrived so far, which may be only part of a reply.
            Dim modem_respond_str As String = Me.m_objSerialComm.ReadExisting
            Utilities.WriteLoggerFile("clsDeviceScanner", "SerialCommForTest_DataReceived", 0, 0, "Modem response: " & modem_respond_str, 0, True, True, "", False, False, "")
            ' A reply may arrive over several events, so the text is gathered until it matches.
            Me.m_strModemReadBuffer &= modem_respond_str

            ' Once a result code is recognised, the buffer is emptied and the waiting thread is
            ' released.
            If modem_respond(Me.m_strModemReadBuffer, modem_full_respond) Then
                Me.m_strModemReadBuffer = ""
                If Me.m_objMre IsNot Nothing Then Me.m_objMre.Set()
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsDeviceScanner", "HandleSerialObjForTest_DataReceiveEvent", 0, 0, "Error: " & ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' This method test if modem return code recognized by system
    ''' </summary>
    ''' <param name="str"> the string to test</param>
    ''' <returns>TRUE if string is OK, Else FALSE</returns>
    ''' <remarks></remarks>
    Private Function modem_respond(ByVal str As String, ByRef return_str As String) As Boolean
        ' Looks for result codes as substrings in a fixed order, so the first code in the list
        ' wins. Example: an echoed "AT" followed by "OK" matches "OK" and returns True with
        ' return_str unchanged; text containing "NO DIAL" sets "NO DIAL TONE".
        Dim bln_exit_string_found As Boolean = False

        If InStr(str, "OK") > 0 Then
            bln_exit_string_found = True
        ElseIf InStr(str, "ERROR") > 0 Then
            return_str = "ERROR"
            bln_exit_string_found = True
        ElseIf InStr(str, "BUSY") > 0 Then
            return_str = "BUSY"
            bln_exit_string_found = True
        ElseIf InStr(str, "NO DIAL") > 0 Then
            return_str = "NO DIAL TONE"
            bln_exit_string_found = True
        ElseIf InStr(str, "NO CARRIER") > 0 Then
            return_str = "NO CARRIER"
            bln_exit_string_found = True
        ElseIf InStr(str, "NO ANSWER") > 0 Then
            return_str = "NO ANSWER"
            bln_exit_string_found = True
        ElseIf InStr(str, "CONNECT") > 0 Then
            return_str = "CONNECT"
            bln_exit_string_found = True
        Else
            bln_exit_string_found = False
        End If

        Return bln_exit_string_found
    End Function



    ''' <summary>
    ''' This method adding modems to list from the 3 methods of modem find
    ''' </summary>
    ''' <param name="modem_data">modem object </param>
    ''' <param name="list">list of modems</param>
    ''' <remarks></remarks>
    Private Sub AddModemToList(ByVal modem_data As Object, ByRef list() As _MODEM_DATA, ByRef index As Integer, ByRef port_founded As String)
        ' Takes either a WMI ManagementObject or a _MODEM_DATA through Object, chooses the branch
        ' by runtime type name and reads members late-bound. It appends at index and advances
        ' index. port_founded is a comma-delimited list of ports already added, and a record whose
        ' port is in it is skipped. ReDim Preserve list(index) also cuts the array to index+1, so
        ' any slots after index are discarded.
        If (modem_data.GetType.Name = "ManagementObject") Then
            Dim com_str As String = "",
                modem_type As String = ""
            Try
                ' Classes without an AttachedTo property throw here, and the modem is then stored
                ' with an empty port. A null AttachedTo value gives Nothing, which concatenates
                ' like "".
                com_str = modem_data("AttachedTo")
            Catch ex As Exception
                com_str = ""
            End Try
            Try
                modem_type = modem_data("DeviceType")
            Catch ex As Exception
                modem_type = ""
            End Try
            ' Example: port_founded "," and com_str "COM3" give a search for ",COM3,", which is
            ' not found, so the modem is added and port_founded becomes ",COM3,". An empty port is
            ' stored once as ",,".
            If Not port_founded.Contains("," & com_str & ",") Then
                port_founded &= com_str & ","
                ReDim Preserve list(index)
                list(index) = New _MODEM_DATA
                list(index).Name = modem_data("Name")
                list(index).PNPDeviceID = modem_data("PNPDeviceID")
                list(index).DeviceID = modem_data("DeviceID")
                list(index).ComPortAttachedName = com_str
                list(index).IsInternal = CheckIfModemIsInternal(modem_type, modem_data("DeviceID"), modem_data("PNPDeviceID"))
                Utilities.WriteLoggerFile("clsDevicesScanner", "AddModemToList", 0, 0, modem_data("Name") & "  Is Internal=" & list(index).IsInternal, 0, _LogMe, False, "", False, False, "")
                index += 1
            End If
        ElseIf (modem_data.GetType.Name = "_MODEM_DATA") Then
            ' Same port check and copy as the WMI branch, but the fields come from an existing
            ' record, including its IsInternal value.
            If Not port_founded.Contains("," & modem_data.ComPortAttachedName & ",") Then
                port_founded += modem_data.ComPortAttachedName + ","
                ReDim Preserve list(index)
                list(index) = New _MODEM_DATA
                list(index).Name = modem_data.Name
                list(index).PNPDeviceID = modem_data.PNPDeviceID
                list(index).DeviceID = modem_data.DeviceID
                list(index).ComPortAttachedName = modem_data.ComPortAttachedName
                list(index).IsInternal = modem_data.IsInternal
                Utilities.WriteLoggerFile("clsDevicesScanner", "AddModemToList", 0, 0, modem_data.Name & "  Is Interanl=" & modem_data.IsInternal, 0, _LogMe, False, "", False, False, "")
                index += 1
            End If
        End If


    End Sub

    ''' <summary>
    ''' True only when DeviceType contains "Internal Modem" and either ID contains "PCI";
    ''' String.Contains is case-sensitive.
    ''' </summary>
    Private Function CheckIfModemIsInternal(ByVal DeviceType As String,
                                            ByVal DeviceID As String,
                                            ByVal PNPDeviceID As String) As Boolean
        ' A missing DeviceType counts as internal. A DeviceType of "" from AddModemToList's catch
        ' does not, so PnP-sourced modems always come out external.
        If DeviceType Is Nothing Then DeviceType = "Internal Modem"
        If DeviceID Is Nothing Then DeviceID = ""
        If PNPDeviceID Is Nothing Then PNPDeviceID = ""
        If DeviceType.Contains("Internal Modem") And (DeviceID.Contains("PCI") Or PNPDeviceID.Contains("PCI")) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' This method test if the required Modem (by is port - port_name) is open or use by other program
    ''' </summary>
    ''' <param name="port_name">String that hold 'PORT NAME' of modem. Will be used for create file to send command in next step.</param>
    ''' <returns>True if modem status is OK and port is accessible. Else, False</returns>
    ''' <remarks></remarks>
    Private Function ModemExist(ByVal port_name As String, ByVal IsInternal As Boolean) As Boolean

        ' Opens the modem's port exclusively and reads its line state. Both CTS and DSR must be on
        ' for True, and the handle is always released afterwards.
        Dim handle As IntPtr
        Dim dw As Integer

        'This block of "Try Catch" code is file the need to systematic check if we can acces the com port.
        'This is done by using a direct call to kernel32.dll and use CreateFile function.
        Try
            Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "CreateFile for: " + port_name, 0, _LogMe, False, "", False, False, "")
            handle = CreateFile("\\.\\" + port_name, GENERIC_READ Or GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, IntPtr.Zero)
            Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "CreateFile return: " + handle.ToInt32.ToString, 0, _LogMe, False, "", False, False, "")

            'This part check modem status 
            'It is done by using a direct call to kernel32.dll and use GetCommModemStatus function.
            If (handle.ToInt32 = -1) Then
                ModemExist = False
            Else
                ' Example: status &H30 has both bits and passes; &H10 alone fails on DSR. A zero
                ' return from GetCommModemStatus fails regardless of the bits.
                If (GetCommModemStatus(handle, dw) <> 0) And ((dw And MS_CTS_ON) = MS_CTS_ON) And ((dw And MS_DSR_ON) = MS_DSR_ON) Then
                    Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "Modem Status is OK (returned data:" + dw.ToString + ")", 0, _LogMe, False, "", False, False, "")
                    ModemExist = True
                Else
                    Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "Modem Status is   N O T   OK (returned data:" + dw.ToString + ")", 0, _LogMe, False, "", False, False, "")
                    ModemExist = False
                End If
            End If
        Catch ex As Exception
            ModemExist = False
            Utilities.WriteErrorToFile("clsDevicesScanner", "ModemExist", 0, 0, "On CreateFile: " + ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
        Try
            Utilities.WriteLoggerFile("clsDevicesScanner", "ModemExist", 0, 0, "CloseHandle for: " + port_name, 0, _LogMe, False, "", False, False, "")
            ' A modem that passed but whose handle cannot be closed is reported False.
            If handle.ToInt32 <> -1 Then
                If CloseHandle(handle) = False Then
                    Utilities.WriteErrorToFile("clsDevicesScanner", "ModemExist", 0, 0, "Unable to release handle", 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
                    ModemExist = False
                End If
            End If
        Catch ex As Exception
            ModemExist = False
            Utilities.WriteErrorToFile("clsDevicesScanner", "ModemExist", 0, 0, "On CloseHandle: " + ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
        Return ModemExist
    End Function

    ''' <summary>
    ''' This Method work to find the AttachedTo port from WMI Query.
    ''' This Method is used for fixing XP PRO behavioe - can not find AttachedTo field in same query for TwoWayPagerService
    ''' </summary>
    ''' <param name="modem_data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetModemAttachedPort(ByVal modem_data As _MODEM_DATA) As String
        ' Looks up a modem's AttachedTo port through Win32_POTSModem by PNPDeviceID, DeviceID or
        ' Name, and returns "" when nothing matches or anything fails. It replaces the shared
        ' searcher's query text.
        Dim str_port As String
        Try
            ' Backslashes and single quotes are escaped for the WQL string literal. A Nothing ID
            ' or name throws here, and the catch then returns "".
            Me.QueryString = "SELECT * FROM Win32_POTSModem WHERE PNPDeviceID like '%" & modem_data.PNPDeviceID.Replace("\", "\\").Replace("'", "\'") & "%' or DeviceID LIKE '%" & modem_data.DeviceID.Replace("\", "\\").Replace("'", "\'") & "%' or Name LIKE '%" & modem_data.Name.Replace("\", "\\").Replace("'", "\'") & "%'"
            Utilities.WriteLoggerFile("clsDevicesScanner", "GetModemAttachedPort", 0, 0, "QueryString:" & vbCrLf &
                        "***************" & vbCrLf & Me.QueryString & vbCrLf &
                        "***************", 0, _LogMe, False, "", False, False, "")
            For Each retObject As Management.ManagementObject In Me._Searcher.Get()
                'If Modem Exist after query_search performed then we will return this string!
                str_port = retObject("AttachedTo")
                Utilities.WriteLoggerFile("clsDevicesScanner", "GetModemAttachedPort", 0, 0, "Attached Port found:" & str_port, 0, _LogMe, False, "", False, False, "")
                ' Returns the first match found; any further matches are not read.
                Return str_port
            Next
            Return ""
        Catch ex As Exception
            Utilities.WriteLoggerFile("clsDevicesScanner", "GetModemAttachedPort", 0, 0, ex.ToString, 0, False, False, "", False, False, "")
        End Try
        Return ""
    End Function

#Region "New Test Stub"
    'New Test Stub
    Public Sub QuerySystemPortsAndModem(Optional ByVal Modem_Port_Scan As _MODEMS_PORTS_SCAN = _MODEMS_PORTS_SCAN.Both,
                                        Optional ByVal skip_open_port As String = "",
                                        Optional ByVal IsTest As Boolean = False)

        ' Test mode runs only the scan named exactly by Port or Modem. It ignores the 30-second
        ' spacing and leaves _SkipPort and _LastScanTime unchanged.
        If IsTest Then
            If Modem_Port_Scan = _MODEMS_PORTS_SCAN.Port Then
                Query_Ports_PNP_AND_SERIAL()
            End If
            If Modem_Port_Scan = _MODEMS_PORTS_SCAN.Modem Then
                QueryAllModems(IsTest)
            End If
        Else
            'Scan System Every 30 seconds.. Not too fast but not too long wait either
            If (Utilities.curr_time_in_mili() - Me._LastScanTime <= 30000) Then Exit Sub
            ' Set before any check, so the port and modem filters see the caller's port for this
            ' scan.
            Me._SkipPort = skip_open_port
            Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySystemPortsAndModem", 0, 0, "Me._SkipPort:" & _SkipPort, 0, _LogMe, False, "", False, False, "")
            Utilities.WriteLoggerFile("", "", 0, 0, vbCrLf & _
                   vbTab & "@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@" & vbCrLf & _
                   vbTab & "@@@@@@@@@@@@@@@   Ports & Modem Scan Start at (" & Utilities.curr_time_mili_resolution & ")  @@@@@@@@@@@@@@@" & vbCrLf & _
                   vbTab & "@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@", 0, _LogMe, False, "", False, False, "")
            ' For Both, ports are scanned before modems, so the modem checks can take live modem
            ' ports out of the freshly built serial list.
            Select Case Modem_Port_Scan
                Case _MODEMS_PORTS_SCAN.Both
                    Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySystemPortsAndModem", 0, 0, "QuerySerialPorts", 0, _LogMe, False, "", False, False, "")
                    QuerySerialPorts()
                    Utilities.WriteLoggerFile("clsDevicesScanner", "QuerySystemPortsAndModem", 0, 0, "QueryAllModems", 0, _LogMe, False, "", False, False, "")
                    QueryAllModems()
                Case _MODEMS_PORTS_SCAN.Modem
                    ' A modem-only scan empties the serial list, so SystemSerialPorts returns
                    ' Nothing afterwards.
                    Me.m_listSerialPorts.Clear()
                    QueryAllModems()
                Case _MODEMS_PORTS_SCAN.Port
                    Me.m_listSerialPorts.Clear()
                    QuerySerialPorts()
            End Select
            ' The time is taken after the scan finishes. Example: a scan stamped 100000 blocks a
            ' call at 125000 (difference 25000 ≤ 30000) and allows one at 130001, and a blocked
            ' call leaves the previous results in place.
            Me._LastScanTime = Utilities.curr_time_in_mili()
            Utilities.WriteLoggerFile("", "", 0, 0, vbCrLf & _
                   vbTab & "@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@" & vbCrLf & _
                   vbTab & "@@@@@@@@@@@@@@@   Ports & Modem Scan Start at (" & Utilities.curr_time_mili_resolution & ")  @@@@@@@@@@@@@@@" & vbCrLf & _
                   vbTab & "@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@", 0, _LogMe, False, "", False, False, "")
        End If
    End Sub

    Public Function TestPort(ByVal port_name As String) As Boolean
        ' Normalises the name the same way as the skip-port comparison before the exclusive open
        ' test. Example: "com4 (Communicator)" is tested as "COM4".
        Return PortExist(port_name.ToUpper.Replace(" (COMMUNICATOR)", ""))
    End Function
#End Region

#End Region

#End Region

#End Region
End Class
