namespace DalraZo.GatewayBL.Collect
{
    // The controllers' history table numbers that the collection asks the engine for (clsSvc_Collect).
    // The project's files do not hold these numbers (the shipped menu lists carry none of these tables), so each
    // stands at a number of its own from 9001 on, which no shipped table uses: the engine answers such a table
    // with nothing, and the rest of the collection goes on.

    public enum PlatinumPlusEnum
    {
        ActiveAlarms = 9001,
        AlarmHistory = 9002,
        FeedQualityPercentageOfSummer_WorkTemperatures = 9003,
        FeedQualityPercentageOfWinter_WorkTemperatures = 9004,
        VFDFanSpeed = 9005,
        SilosStatus = 9006,
        PowerMeterDataRecord = 9007,
        WebWeighTable = 9008
    }

    public enum ElementEnum
    {
        AlarmHistory = 9101
    }

    public enum SuperguardEnum
    {
        AlarmHistory = 9201
    }
}
