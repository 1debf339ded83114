Imports Velvono.GroupCommunication.Serial.HayesModem
Imports Velvono.GroupCommunication.Serial.VelvonoPortComm
''' <summary>
''' Class used as factory to create transporters object, this is used instead o factory class
''' which use the design pattern Transporter Factory.
''' </summary>
Public Class TransporterFactory

    ''' <summary>
    ''' Creates a serial transport object
    ''' </summary>
    ''' <param name="_PortName"></param>
    ''' <param name="_BaudRate"></param>
    ''' <param name="_LoggerPath"></param>
    ''' <returns>ITransport object</returns>
    Public Function CreateSerial(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String) As ITransport
        ' The arguments go straight to the Serial constructor, with no checks here.
        Return New Serial(_PortName, _BaudRate, _LoggerPath)
    End Function

    ''' <summary>
    ''' Builds the same Serial object as CreateSerial from the same three arguments.
    ''' </summary>
    Public Function CreateVelvonoPortComm(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String) As ITransport
        Return New Serial(_PortName, _BaudRate, _LoggerPath)
    End Function

End Class
