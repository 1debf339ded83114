namespace DalraZo.GatewayBL.Collect
{
    // The controllers' history table numbers that the collection asks the engine for (clsSvc_Collect): the command
    // numbers of PlatinumPro's table classes (ActiveAlarm, HistoryAlarms, FDQProgramTab1/2, JalberaDrive, HK_SSC, HK_PowerMeter,
    // WebWeight). No file gives the Element's or SuperGuard's alarm history table, so those are not asked for.

    public enum PlatinumPlusEnum
    {
        ActiveAlarms = 7,
        AlarmHistory = 87,
        FeedQualityPercentageOfSummer_WorkTemperatures = 315,
        FeedQualityPercentageOfWinter_WorkTemperatures = 327,
        VFDFanSpeed = 257,
        SilosStatus = 326,
        PowerMeterDataRecord = 334,
        WebWeighTable = 312
    }
}
