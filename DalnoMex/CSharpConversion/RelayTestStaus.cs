/*
 * Relay test states numbered from IDLE at 0 to READ_ERROR at 5.
 */
namespace DalnoMex
{
    public enum RelayTestStaus
    {
        IDLE,
        FINISH,
        READ_OK,
        READ_FAILED,
        READ_TABLE,
        READ_ERROR
    }
}
