''' <summary>
''' Define the different tansoporastion types that have implementation according to the ITransport intrface definition.
''' Currently include
''' 1. Serial - Using the Standart serial port with RS232 cable
''' 2. OffLine - Transferring data via shared data folder
''' 3. VelvonoPortCom - Transferring data via VelvonoPortCom
'''</summary>
Public Enum TransportersType
    ''' <summary>
    ''' None is zero, so an unset TransportersType reads as None; the other values follow
    ''' declaration order.
    ''' </summary>
    None
    Serial
    OffLine
    VelvonoPortComm
    ' The name that the engine (ValbeTix) uses for the computer's own serial port.
    COMPUTER_SERIAL_PORT = Serial
    ' The communication test opens the local COM port that it is given.
    LOCAL_COM_TEST = Serial
End Enum
