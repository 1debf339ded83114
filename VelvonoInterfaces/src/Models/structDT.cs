namespace Velvono.Interfaces.Models
{
    public struct structDT
    {
        public int Year;
        public int Month;
        public int Day;
        public int Hour;
        public int Minute;
        public int Seconds;

        public override bool Equals(object obj)
        {
            // null compares as an all-zero date and time, as in the engine's structDT.
            structDT objOtherDt = obj == null ? new structDT() : (structDT)obj;
            return Year == objOtherDt.Year && Month == objOtherDt.Month && Day == objOtherDt.Day &&
                   Hour == objOtherDt.Hour && Minute == objOtherDt.Minute && Seconds == objOtherDt.Seconds;
        }

        public override int GetHashCode()
        {
            return ((((Year * 13 + Month) * 32 + Day) * 24 + Hour) * 60 + Minute) * 60 + Seconds;
        }
    }
}
