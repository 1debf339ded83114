namespace Velvono.Interfaces.Models
{
    public class clsSwitchInfo
    {
        public int SwitchNumber { get; set; }
        public eSwitchStatus SwitchStatus { get; set; }
        public bool IsSwitchChange { get; set; }
    }
}
