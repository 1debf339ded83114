/*
 * Lists the events a communication link reports, with fixed values from zero to four.
 */
namespace Velvono.Interfaces.Enums
{
    public enum CommunicationEvents
    {
        ConnectionProcessComplete	= 0,
		DisonnectionProcessComplete = 1,
		RequestToDisconnectCommunication = 2,
        ConnectionShutDown = 3,
        InvalidConnectionSetup = 4
    }
}
