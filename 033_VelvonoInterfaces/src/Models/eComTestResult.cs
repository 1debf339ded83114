namespace Velvono.Interfaces.Models
{
    public enum eComTestResult
    {
        OK,
        COM_ERROR,
        PING_ERROR
    }
}
