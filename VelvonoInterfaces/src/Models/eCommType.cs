/*
 * Communication types; SerialPort and CommunicatorService are aliases sharing the values zero and
 * two, and Tcp takes three.
 */
namespace Velvono.Interfaces.Models
{
    public enum eCommType
    {
        DirectCommunicationRNP,
        DirectCommunicationMultiCom,
        MultiComPortXML,
        SerialPort = DirectCommunicationRNP,
        CommunicatorService = MultiComPortXML,
        Tcp = 3
    }
}
