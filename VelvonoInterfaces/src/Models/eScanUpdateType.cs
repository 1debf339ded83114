/*
 * Scan update stages with fixed values from PING at zero to three.
 */
namespace Velvono.Interfaces.Models
{
    public enum eScanUpdateType
    {
        PING  =0,
        ANALYZE = 1,
        LOAD_CONTROLLER_CONFIG = 2, 
        LOAD_CONTROLLER_DATA = 3
    }
}
