/*
 * Names the transport a connection uses, with None at zero as the default.
 */
namespace Velvono.Interfaces.Enums
{
    public enum TransportersType
    {
        None        = 0,
        Serial      = 1,
        Modem       = 2,
        Internet    = 3,
        OffLine     = 4,
        VelvonoPortComm     = 5
    }
}
