namespace Velvono.Interfaces.Models
{
    public class clsOverviewStatus
    {
        public int GrowthDay;
        public structDT ControllerDT;
        public string HouseBoordingStatus;
        public bool AlarmFlag;
        public bool SignatureFlag;
        public bool IsControllerLocked;
        public eSirenStatus SirenStatus;

        /// <summary>The name the web notifications read HouseBoordingStatus by.</summary>
        public string HouseStatus { get { return HouseBoordingStatus; } }
    }
}
