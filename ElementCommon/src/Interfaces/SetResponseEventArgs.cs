/*
 * Result of a set request: request id, success flag and gateway result. These are get-only, so
 * they are fixed at construction.
 */
using System;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public class SetResponseEventArgs: EventArgs
    {
        /// <summary>
        /// Leaves RequestId null, Succeeded false and GwResult at its enum default value.
        /// </summary>
        public SetResponseEventArgs()
        {
        }

        public SetResponseEventArgs(string requestId, bool succeeded, GwResult gwResult = GwResult.GW_Ok)
        {
            RequestId = requestId;
            Succeeded = succeeded;
            GwResult = gwResult;
        }

        public string RequestId { get; }

        public bool Succeeded { get;  }

        public GwResult GwResult { get; }
    }
}
