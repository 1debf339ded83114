''' <summary>
''' Describ the errors related to communication process. NOTE: Do not change the first commincation error code value (i.e. CE_TRANSPORTER_ERROR_CODES_START = 12).
''' This values are equal to the return code from the internet device DLLs. thus the errors return codes are direct maping.
''' This means that MYRR_INTERENT_DEVICE_PORTS.dll and BLUETOOTH return codes are by direct mapping to the error code describes in the above enum.
''' </summary>
Public Enum CommunicationErrorCodes
    ''' <summary>No Errors occured</summary>
    CE_None = 0

    ''' <summary>Crreating transporter error code</summary>
    CE_CreatingTransporter = 1

    ''' <summary>Crreating protocol error code</summary>
    CE_CreatingProtocol = 2

    ''' <summary>Crreating FTP error code</summary>
    CE_CreatingFTP = 3

    ''' <summary>Indicate that the connection process failed</summary>
    CE_ConnectionFailed = 4

    ''' <summary>Indicate that the connection process cant continue</summary>
    CE_ConnectionAbort = 5

    ''' <summary>Indicate that the connection process has been stoped, used during connection hangup routin.</summary>
    CE_ConnectionHangedup = 6

    ''' <summary>Indicate general error</summary>
    CE_General = 7

    ''' <summary>Crreating internet device error code</summary>
    CE_CreatingIntenetDevice = 8
    ''' <summary>received ichip data error code</summary>
    CE_ReceivingIChipData = 9

    ''' <summary>Crreating modem device error code</summary>
    CE_CreatingModemDevice = 10

    ''' <summary>Crreating serial device error code</summary>
    CE_CreatingSerialDevice = 11

    ''' <summary>Indicate that the next error code will be the first and starting point of all the transporter errors code.
    ''' The actual transporters error codes are added in the following enum.</summary>
    CE_TRANSPORTER_ERROR_CODES_START

    ''' <summary>Indicates that the selected com port is not exist</summary>
    CE_ComPortNotExist

    ''' <summary>Indicates that the selected com port is already open</summary>
    CE_ComPortAlreadyOpen

    ''' <summary>Indicates that the modem failed to init</summary>
    CE_ModemFailedToInit

    ''' <summary>Indicates That the connection failed because of No carriar</summary>
    CE_ModemConnectionFailedDueToNoCarriar

    ''' <summary>Indicates That the connection failed because the dialed device is busy</summary>
    CE_ModemConnectionFailedDueToBusy

    ''' <summary>Indicates That the connection failed because there is no dail tone</summary>
    CE_ModemConnectionFailedDueToNoDialTone

    ''' <summary>Indicates That the connection failed because the device that was dialed is no answering</summary>
    CE_ModemConnectionFailedDueToNoAnswer

    ''' <summary>Indicates That the connection failed due time out</summary>
    CE_ModemConnectionFailedDueToTimeout

    ''' <summary>Indicates that the modem faild to hungup, used during connection hangup routin.</summary>
    CE_ModemHungupFailed

    ''''''''''''''''''' internet tansport errors

    ''' <summary>Indicate general error</summary>
    CE_ModemGeneralError

    ''' <summary>Indicates That the can not access the coms port, it is locked by the OS.</summary>
    CE_ModemPortAccessDenied

    ''' <summary>Inidcate that the connection faild due to time out</summary>
    CE_InternetTimeOut

    ''' <summary>The coonection is close the socket, The connection is lost</summary>
    CE_InternetSocketClose

    ''' <summary>There is other connection already exist, thus this one faild </summary>
    CE_InternetOtherConnectionExist

    ''' <summary>The setup parameters for connecting the device are not valid, for example is invalid phone number, or customer adrees</summary>
    CE_InvalidConnectionSetupParameters

    ''' <summary>Indictes that the process of connection abort by user</summary>
    CE_ConnectionAbortedByUser

    ''' <summary>Indicates that the internet device, is not active.</summary>
    CE_InternetDeviceOffline

    ''' <summary>Indicates that the IP for the internet connection is empty, have to input IP</summary>
    CE_InternetDeviceIPEmpty

    ''' <summary>Indicats that internet SNET is conneted</summary>
    CE_InternetSNETConnected

    ''' <summary>Indicates that internet device was not found</summary>
    CE_InternetDeviceNotFound

    ''' <summary>Indicates that internet incorrect connection parameters</summary>
    CE_InternetIncorrectConnectionParams

    ''' <summary>Indicates that internet faild to connect to server</summary>
    CE_InternetFaildToConnectToServer

    ''' <summary>Indicates that internet faild to get account info</summary>
    CE_InternetFaildToGetAccountInfo

    ''' <summary>Indicates that internet account access error</summary>
    CE_InternetAccountAccessError

    ''' <summary>Internet general error</summary>
    CE_InternetGeneralError

    ''' <summary>Internet error parsing ichip data</summary>
    CE_InternetErrorParsingIChipData

    ''' <summary>The name that the engine (ValbeTix, clsSite.Communication.vb) uses for CE_None.</summary>
    NONE = CE_None
End Enum
