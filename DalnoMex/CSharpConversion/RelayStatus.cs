namespace DalnoMex
{
    /// <summary>
    /// Relay Status (Controller).
    /// </summary>
    public enum RelayStatus : byte
    {
        /// <summary>
        /// Relay is off.
        /// </summary>
        OFF = 0x00,
        /// <summary>
        /// Relay is on.
        /// </summary>
        _ON,
        /// <summary>
        /// Relay is auto off.
        /// </summary>
        AUTO_OFF,
        /// <summary>
        /// Relay is auto on.
        /// </summary>
        AUTO_ON,
        /// <summary>
        /// Relay is on fault.
        /// </summary>
        FAULT,

        NOT_EXIST

    }
}
