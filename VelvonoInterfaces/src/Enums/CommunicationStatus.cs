/*
 * Names the states of a communication link, fixed from Connecting at zero to Idle at six.
 */
namespace Velvono.Interfaces.Enums
{
    public enum CommunicationStatus
    {
        Connecting	     = 0,
		Connected	     = 1,
		Receiving	     = 2,
		Tansmiting	     = 3,
		Disconnecting    = 4,
		Disconnected     = 5,
		Idle             = 6
    }
}
