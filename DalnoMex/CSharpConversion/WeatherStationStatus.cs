/*
 * Byte-backed transmit states numbered 0 to 2.
 */
namespace DalnoMex
{
    public enum WeatherStationStatus : byte
    {
        TRANSMIT = 0,
        TRANMIT_IN_PROCESS = 1,
        TRANSMIT_DONE = 2,
    }
}
