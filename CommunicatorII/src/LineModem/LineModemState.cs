/*
 * Base for line modem states, which override DoAction; this fallback only logs an error and
 * returns false.
 */
using CommunicatorIICommon;

namespace CommunicatorII.LineModem
{
    public class LineModemState
    {
        public virtual bool DoAction(LineModemContext _lineModemContextState)
        {
            ErrorHandler.ErrorMessage("Error not supose to implement base class function of LineModemState");
            return false;

        }
    }
}
