// Stand-in for the outside GSM-modem library's signal helper (namespace SMSSender):
// turns the modem's AT+CSQ strength into a level name. Only what SmsSenderService calls.
namespace SMSSender
{
    public static class SignalQuality
    {
        /// <summary>Level of an AT+CSQ strength (0..31, 99 unknown): NoSignal, poor, fair, good or excellent.</summary>
        public static string Describe(int strength)
        {
            if (strength <= 0 || strength == 99)
                return "NoSignal";
            if (strength < 10)
                return "poor";
            if (strength < 15)
                return "fair";
            if (strength < 20)
                return "good";
            return "excellent";
        }
    }
}
