/*
 * Turns a gateway result code into an exception whose message names that code, so a failed
 * controller call can be thrown straight to callers.
 */
using System;
using System.Linq;
using NMCCommon;

namespace CFControllerRequestBL.Class.General
{
    public class CFControllerRequestBLException : Exception
    {
        private static string Init(GwResult pControllerAnswer)
        {
            // debug, do not translate
            string whatIe = string.Concat("GwResult: ", pControllerAnswer);
            // GW_Ok gives an empty message. Each listed failure code gives "GwResult: " plus the
            // enum name. Any other value has " Unknown" appended, so unlisted codes still throw
            // but are marked that way.
            switch (pControllerAnswer)
            {
                case GwResult.GW_Ok: return string.Empty;

                case GwResult.GW_TimeOut:
                case GwResult.GW_OutOfSequence:
                case GwResult.GW_NAK:
                case GwResult.GW_BadArg:
                case GwResult.GW_RequestStateError:
                case GwResult.GW_BusyTimeOut:
                case GwResult.GW_UnsupportedVersion:
                case GwResult.GW_BadResponse:
                    return whatIe;

                default:
                    return whatIe + " Unknown";
            }
        }
        public CFControllerRequestBLException(GwResult pControllerAnswer)
            : base(Init(pControllerAnswer)) { /*nop*/}
    } // class CFControllerRequestBLException
}
