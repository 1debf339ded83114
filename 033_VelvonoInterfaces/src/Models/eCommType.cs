namespace Velvono.Interfaces.Models
{
    public enum eCommType
    {
        DirectCommunicationRNP,
        DirectCommunicationMultiCom,
        MultiComPortXML
    }
}
