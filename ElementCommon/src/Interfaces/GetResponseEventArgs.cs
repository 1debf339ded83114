/*
 * Immutable result of a get request: the response table, success flag, empty-table flag and
 * gateway result, tied to the request by its id. Message is the only settable member and stays
 * null unless a caller assigns it.
 */
using System;
using Element.Common.Models;

namespace Element.Common.Interfaces
{
    public class GetResponseEventArgs : EventArgs
    {
        public GetResponseEventArgs(string requestId, HalResponseTable data, bool succeded, bool isEmpty = false, GwResult gwResult = GwResult.GW_Ok)
        {
            RequestId = requestId;
            Table = data;
            Succeeded = succeded;
            IsEmptyTable = isEmpty;
            GwResult = gwResult;
        }

        public HalResponseTable Table { get; }

        public bool Succeeded { get; }

        public bool IsEmptyTable { get; }

        public GwResult GwResult { get; }

        public string RequestId { get; }

        /// <summary>What the gateway said about the request.</summary>
        public string Message { get; set; }

        /// <summary>
        /// The gateway result as its underlying integer value.
        /// </summary>
        public int GwErrorCode => (int)GwResult;
    }
}
