using System;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Interfaces;
using Element.Common.Models;

namespace Element.RNBLNext.Services
{
    /// <summary>
    /// The HAL request queue: requests wait in order, at most maxPackSize are out at the parser at a time;
    /// a sent request stays until its answer (or its time-out) releases it.
    /// </summary>
    public class ConcurrentRequestQueue
    {
        private readonly IConsoleService _Console;
        private readonly IRnblLoggerService _Logger;
        private readonly int _MaxPackSize;
        private readonly List<Request> _Waiting = new List<Request>();
        private readonly List<Request> _Sent = new List<Request>();
        private int _NumReceived;

        public ConcurrentRequestQueue(IConsoleService console, IRnblLoggerService logger, int maxPackSize)
        {
            _Console = console;
            _Logger = logger;
            _MaxPackSize = maxPackSize > 0 ? maxPackSize : 1;
        }

        public event EventHandler<QueueStatus> QueueStatusEvent;

        public bool IsInitialization { get; set; }

        public int NumSentRequests { get { lock (_Sent) return _Sent.Count; } }

        public void Add(Request request)
        {
            int before;
            lock (_Sent)
            {
                before = _Waiting.Count;
                request.TimeStamp.Enqueued = DateTime.Now.Ticks;
                _Waiting.Add(request);
            }
            _Console?.WriteLine($"enqueued {request}");
            QueueStatusEvent?.Invoke(this, new QueueStatus { NumRequestsBeforeSend = before, NumRequestsAfterSend = before + 1, NumRequestsRecieved = _NumReceived });
        }

        /// <summary>The next waiting request, now counted as sent; null when none waits or the pack is full.</summary>
        public Request GetNextAvailable()
        {
            lock (_Sent)
            {
                if (_Waiting.Count == 0 || _Sent.Count >= _MaxPackSize) return null;
                var request = _Waiting[0];
                _Waiting.RemoveAt(0);
                request.TimeStamp.Sent = DateTime.Now.Ticks;
                _Sent.Add(request);
                return request;
            }
        }

        public Request GetSentRequest(string requestId)
        {
            lock (_Sent) return _Sent.FirstOrDefault(r => r.RequestID == requestId);
        }

        public void ReleaseSentRequest(Request request)
        {
            lock (_Sent)
            {
                if (_Sent.Remove(request)) _NumReceived++;
            }
        }

        /// <summary>Drops a request that timed out, whether it was sent or still waits.</summary>
        public void ReleaseSentRequest(string requestId, int houseNumber)
        {
            lock (_Sent)
            {
                _Sent.RemoveAll(r => r.RequestID == requestId && r.HouseNumber == houseNumber);
                _Waiting.RemoveAll(r => r.RequestID == requestId && r.HouseNumber == houseNumber);
            }
            _Logger?.Warn($"request {requestId} of house {houseNumber} released without an answer");
        }
    }
}
