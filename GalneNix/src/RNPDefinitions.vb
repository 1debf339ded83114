''' <summary>
''' States of the clsRNP read and write machines. _NEXT_STATE adds one, so the members stand in
''' the order the states run: after EndMessage comes Restart, which starts the next block.
''' </summary>
Public Enum Comm_State
    Idle
    Start
    SendRequest
    SendingRequest
    WaitForAnswer
    CheckAnswer
    SendReceiveMessage
    CheckMessage
    EndMessage
    Restart
    CommErrorIgnore
    CommError
End Enum

''' <summary>
''' Link-control byte of a request: DCM for the communicator (unit 0), RCU for a controller.
''' </summary>
Public Enum LinkControl As Byte
    DCM = 1
    RCU = 2
End Enum

''' <summary>
''' Direction byte of a request.
''' </summary>
Public Enum Data_Direction As Byte
    RQUEST_DATA_FROM_CONTROLLER = 0
    UPDATE_CONTROLLER_DATA = 1
End Enum

''' <summary>
''' Request-type byte of a request.
''' </summary>
Public Enum Request_Type As Byte
    ReqAdmin = 0
    ReqProtocolVersion = 1
    ReqFileLength = 2
    ReqDbFile = 3
End Enum

Public Enum Connection_Type
    Serial
End Enum

''' <summary>
''' What the last answer header held: the answer code, unit type, sub-type and endian bit (128 or 0).
''' </summary>
Public Structure _RequestStatus
    Public Answer As Byte
    Public UnitType As Byte
    Public UnitSubType As Byte
    Public Endian As Byte
End Structure

''' <summary>
''' Handed to RNPError's handlers. A structure, so clsRNP's field holds a value without being created.
''' </summary>
Public Structure ProtocolErrorObject
    Public Attempt As Integer
    Public ProtocolState As String
    Public ErrorCode As Integer
    Public ErrorDescription As String
End Structure

''' <summary>
''' The fixed byte sequences of the line: a request starts with _FF and _ATTE; _EOT ends an
''' exchange; _MAC is sent before a write starts over.
''' </summary>
Public Module RNPBytes
    Public ReadOnly _FF As Byte() = {&HFF}
    Public ReadOnly _ATTE As Byte() = System.Text.Encoding.ASCII.GetBytes("ATTE")
    Public ReadOnly _EOT As Byte() = {&H4}
    Public ReadOnly _MAC As Byte() = System.Text.Encoding.ASCII.GetBytes("MAC")
End Module

''' <summary>
''' Protocol settings, read by LoadExistConfig from RNP_Config.xml in the settings folder when
''' that file exists; missing elements keep their defaults (0 attempts means 3).
''' </summary>
Public Class Config
    Public Const FILE_NAME As String = "RNP_Config.xml"

    Public Property RcvMaxAttempt As Integer
    Public Property TrsMaxAttempt As Integer
    Public Property SendEOT As Boolean = True
    Public Property LogEran As Boolean
    Public Property PringRequest As Boolean
    Public Property PrintResponse As Boolean
    Public Property PrintTransmit As Boolean
    Public Property LogRequestSent As Boolean
    Public Property DelayRequestInMiliSeconds As Integer

    Public Sub LoadExistConfig(ByVal SettingFolder As String)
        Dim path As String = System.IO.Path.Combine(SettingFolder, FILE_NAME)
        If Not System.IO.File.Exists(path) Then Exit Sub
        Dim root As XElement = XDocument.Load(path).Root
        For Each element As XElement In root.Elements()
            Dim prop As System.Reflection.PropertyInfo = GetType(Config).GetProperty(element.Name.LocalName)
            If prop IsNot Nothing Then prop.SetValue(Me, Convert.ChangeType(element.Value, prop.PropertyType))
        Next
    End Sub
End Class
