namespace DalraZo.Core
{
    /// <summary>The gateway's alarm settings, sent from the web to the gateway (SaveAlarmSettings); no caller reads a member.</summary>
    public class clsAlarmSettings
    {
    }
}
