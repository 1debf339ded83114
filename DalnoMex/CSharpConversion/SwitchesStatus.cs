namespace DalnoMex
{
    public enum SwitchesStatus : byte
    {
        /// <summary>
        /// Switch is off.
        /// </summary>
        OFF = 0x00,
        /// <summary>
        /// Switch is on.
        /// </summary>
        _ON,
        /// <summary>
        /// Switch is on auto.
        /// </summary>
        AUTO,
        /// <summary>
        /// Switch is not connected.
        /// </summary>
        _NOT_CONNECTED
    }
}
