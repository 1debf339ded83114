/*
 * Names four parameter kinds, from Status at 0 through History at 3.
 */
namespace DalnoMex
{
    public enum ParameterType
    {
        Status,
        Sensor,
        Active,
        History
    }
}
