/*
 * Identifies the protocol in use; NONE, at zero, is the enum's default value.
 */
namespace Velvono.Interfaces.Enums
{
    public enum Protocols
    {
        NONE = 0,
        GalneNix = 1,
        VelvonoNetMultiPortAdapter = 2,
        VelvonoNetXMLMultiPortAdapter = 3,
    }
}
