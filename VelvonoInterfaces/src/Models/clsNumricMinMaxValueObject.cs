namespace Velvono.Interfaces.Models
{
    public class clsNumricMinMaxValueObject
    {
        public string MinValue;
        public string MaxValue;
        public string Message;
        public bool IsPreventUnitConversion = false;
    }
}
