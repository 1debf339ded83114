/*
 * Communication test results; Success and Com_Port_Status_OK are aliases of OK, value zero.
 */
namespace Velvono.Interfaces.Models
{
    public enum eComTestResult
    {
        OK,
        COM_ERROR,
        PING_ERROR,
        Success = OK,
        Com_Port_Status_OK = OK,
        Com_Port_Already_In_Use = 3
    }
}
