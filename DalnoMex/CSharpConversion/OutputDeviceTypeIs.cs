/*
 * Byte-sized output kinds numbered 0 to 7, with NONE at 0. Values are sequential rather than bit
 * flags, so each combination has its own member instead of being ORed together.
 */
namespace DalnoMex
{
    public enum OutputDeviceTypeIs : byte
    {
        NONE,
        IS_DEVICE,
        IS_RELAY,
        IS_ANALOG_OUT,
        IS_TEMPERATURE_ZONE,
        IS_RELAY_OR_ANALOG_OUT,
        IS_ANALOG_OUT_OR_COMM,
        IS_RELAY_ANALOG_OUT_OR_COMM,
    }
}
