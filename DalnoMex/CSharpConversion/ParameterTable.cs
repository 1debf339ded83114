/*
 * Names nine parameter tables, numbered 0 to 8 starting with General.
 */
namespace DalnoMex
{
    public enum ParameterTable
    {
        General,
        TempSensor,
        Consumption,
        AvgWeight,
        FeedInv,
        DigitalOut,
        AnalogOut,
        HistoryTemp,
        HistoryWeight
    }
}
