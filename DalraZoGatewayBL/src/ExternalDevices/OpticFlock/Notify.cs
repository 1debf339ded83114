/*
 * Callback shape for one received line, as raised by ComManager.ReceivedData.
 */
namespace DalraZo.GatewayBL.ExternalDevices.OpticFlock
{
    public delegate void Notify(string strData);
}
